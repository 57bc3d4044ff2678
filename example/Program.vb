''' <summary>
''' The library's short example: sets swGlobals as a host does, then shows one form whose controls
''' are bound to one DataSet row. Save checks the required fields and shows the answer.
''' </summary>
Module Program

    Public Sub Main()
        gDBConnection1 = New SqlServerStandIn.InMemorySqlConnection()
        ' The connection is set before this line because dbHelper, and the swGlobals queries
        ' later, open it only when it is closed. Schema.sql must sit beside the executable; if it
        ' is missing, ReadAllText throws before the form exists.
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema.sql")))
        gCheckedColor1 = Color.Khaki : gCheckedColor2 = Color.LightGreen : gCheckedColor3 = Color.LightPink
        ' Index 0 is left Nothing and the list sits at index 1, the same id the colour combo is
        ' given below. Entries at one index of the three arrays belong together, so "Green" pairs
        ' with 2 and "G".
        ComboBoxValues = {Nothing, New ComboBoxList With {.Description = {"Red", "Green", "Blue"}, .nCodeValue = {1, 2, 3}, .sCodeValue = {"R", "G", "B"}}}

        Dim data As New DataSet
        Dim patient As DataTable = data.Tables.Add("Patient")
        For Each name As String In {"Name", "Phone", "Colour", "Smoker", "Gender"}
            patient.Columns.Add(name, GetType(String))
        Next
        patient.Columns.Add("Visit", GetType(Date))
        ' Values go in column order: Name, Phone, Colour, Smoker, Gender, Visit. Only Colour gets
        ' a value ("G"), so every other field starts as DBNull, and Visit has no date.
        patient.Rows.Add(DBNull.Value, DBNull.Value, "G", DBNull.Value, DBNull.Value, DBNull.Value)

        Dim form As New Form With {.Text = "swWindowControls example", .ClientSize = New Size(260, 270)}
        Dim nameBox As New swTextBox With {.Z_Val_Required = True, .Z_Val_ShowErrorIcon = True, .Z_Val_FieldReference = "Name", .Location = New Point(12, 12)}
        ' Binding to the DataTable itself ties the box to the table's current row, which is the
        ' single row added above.
        nameBox.DataBindings.Add("Text", patient, "Name")
        Dim phone As New swTextBox With {.Z_Val_MaskEdit = "(###) ###-####", .Location = New Point(12, 42)}
        phone.DataBindings.Add("Text", patient, "Phone")
        Dim colour As New swComboBox With {.ZComboBoxId = 1, .Location = New Point(12, 72)}
        Dim smoker As New swCheckBox With {.Text = "Smoker", .ZSaveValue = "Y", .ZCheckedColor = 1, .Location = New Point(12, 102)}
        ' The checkbox is bound through ZDatabaseValue rather than Checked, so the column holds
        ' the saved text ("Y") and not a Boolean.
        smoker.DataBindings.Add("ZDatabaseValue", patient, "Smoker")
        Dim female As New swRadioButton With {.Text = "Female", .ZSaveValue = "F", .ZCheckedColor = 1, .Location = New Point(12, 132)}
        Dim male As New swRadioButton With {.Text = "Male", .ZSaveValue = "M", .ZCheckedColor = 1, .Location = New Point(122, 132)}
        For Each choice As swRadioButton In {female, male}
            ' The radio buttons get no DataBindings entry. Instead each one is handed the DataSet,
            ' table and column by name, and bInitialized is set only after those three are in
            ' place.
            choice.myDataset = data : choice.ZTableName = "Patient" : choice.ZColumnName = "Gender"
            choice.bInitialized = True
        Next
        Dim visit As New swDateTimePicker With {.ShowCheckBox = True, .Location = New Point(12, 162)}
        Dim visitBinding As New Binding("Value", patient, "Visit", True)
        ' Both handlers are attached before the binding joins DataBindings, so they are in place
        ' for its first transfer of the DBNull Visit value.
        AddHandler visitBinding.Format, AddressOf visit.DTFormatter
        AddHandler visitBinding.Parse, AddressOf visit.DTParser
        visit.DataBindings.Add(visitBinding)
        ' Once the form has loaded, the picker's display rules run on their own.
        AddHandler form.Shown, Sub()
                                   visit.bInitializing = False
                                   visit.RunValueChanged()
                               End Sub
        Dim save As New swButtonSave With {.Location = New Point(12, 200)}
        AddHandler save.SaveForm, Sub()
                                      ' The check runs over the whole form, where nameBox is the
                                      ' only control marked Z_Val_Required. With an empty Name it
                                      ' takes the Else branch.
                                      If swTextBox.requiredFieldsCheck(form) Then
                                          MessageBox.Show(form, "Every required field is filled.", "Save")
                                      Else
                                          MessageBox.Show(form, "A required field is empty.", "Save")
                                      End If
                                  End Sub

        form.Controls.AddRange({nameBox, phone, colour, smoker, female, male, visit, save})
        ' The colour list is loaded before its value is bound, so that the row's code is found.
        colour.LoadComboBox()
        colour.DataBindings.Add("SelectedValue", patient, "Colour")
        ' Run blocks until the form is closed.
        Application.Run(form)
    End Sub

End Module
