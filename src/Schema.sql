-- The tables that the controls read and write (SQL Server).
CREATE TABLE custom_dictionary (
    custom_id DECIMAL(18, 0) NOT NULL PRIMARY KEY,
    word NVARCHAR(100) NOT NULL
);
CREATE TABLE control_translations (
    language_id INT NOT NULL,
    control_id INT NOT NULL,
    caption_text NVARCHAR(255) NOT NULL
);
CREATE TABLE learned_values (
    dynamic_id INT NOT NULL,
    learned_value NVARCHAR(500) NOT NULL
);
