' Button that holds color, text, category, phrase, id and phrase-edit values in public fields,
' exposes only the id to the designer, and defaults to a 128 by 64 size.
Imports System.ComponentModel

Public Class swButtonCustom
    Public MyColor As System.Drawing.Color
    Public MyButtonText As String
    Public MyCategory As String
    Public MyPhrase As String
    Public MyButtonId As Integer
    Public MyAllowPhraseEdit As Boolean


    Public Sub New()
        MyBase.New()

        ' Assigned before InitializeComponent, so any color set there replaces Transparent.
        MyColor = Color.Transparent
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.FlatStyle = FlatStyle.System

    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZButtonId() As Integer
        Get
            Return MyButtonId
        End Get
        Set(ByVal Value As Integer)
            MyButtonId = Value
        End Set
    End Property

    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New Size(128, 64)
        End Get
    End Property


End Class
