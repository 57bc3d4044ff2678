' A clickable control that fills another control's Text with a path picked by the user.
' ZFolderOnly selects the folder browser instead of the file dialog, and AllFiles widens the file
' filter from images to every file. After the chosen path goes through GetUNCPath and into
' MyFieldToUpdate, each of its data bindings is suspended and resumed. MyFieldToUpdate must be set
' before any click.
Option Explicit On

Imports System.ComponentModel
Imports System.Windows.Forms
Imports melralin.solutions.globals.swglobals
Public Class swFileOpen

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private _MyField As Control
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property MyFieldToUpdate() As Control
        Get
            Return _MyField
        End Get
        Set(ByVal Value As Control)
            _MyField = Value
        End Set
    End Property
    Private _FolderOnly As Boolean
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZFolderOnly() As Boolean
        Get
            Return _FolderOnly
        End Get
        Set(ByVal Value As Boolean)
            _FolderOnly = Value
        End Set
    End Property
    Public AllFiles As Boolean = False
    Public _sFile As String
    ''' <summary>
    ''' Both dialogs are created once and reused on every click.
    ''' </summary>
    Private ofd As New OpenFileDialog
    Private fbd As New FolderBrowserDialog
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ofd.Multiselect = False
        If AllFiles Then
            ofd.Filter = "Files(*.*)|*.*"
        Else
            ofd.Filter = "Image Files(*.BMP;*.JPG;*.GIF;*.TIF)|*.BMP;*.JPG;*.GIF;*.TIF"
        End If
        ofd.FilterIndex = 1
        ' False leaves the process's current directory at the folder last browsed.
        ofd.RestoreDirectory = False
        fbd.ShowNewFolderButton = False
        If ZFolderOnly Then

            If fbd.ShowDialog() = DialogResult.OK Then
                MyFieldToUpdate.Text = GetUNCPath(fbd.SelectedPath)

                ' force the binding to re-read the value at the source

                Dim b As Binding
                For Each b In MyFieldToUpdate.DataBindings
                    b.BindingManagerBase.SuspendBinding()
                    b.BindingManagerBase.ResumeBinding()
                Next
            End If
        Else
            If ofd.ShowDialog = DialogResult.OK Then
                MyFieldToUpdate.Text = GetUNCPath(ofd.FileName)
                ' Keeps only the file name: "C:\img\a.jpg" has its last backslash at index 6, so
                ' Remove(0, 7) leaves "a.jpg"; with no backslash, Remove(0, 0) keeps the whole
                ' name.
                _sFile = ofd.FileName.Remove(0, ofd.FileName.LastIndexOf("\") + 1)
                ' force the binding to re-read the value at the source

                Dim b As Binding
                For Each b In MyFieldToUpdate.DataBindings
                    b.BindingManagerBase.SuspendBinding()
                    b.BindingManagerBase.ResumeBinding()
                Next
            End If
        End If
    End Sub


End Class 'swfileopen
