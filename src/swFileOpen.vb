' Turns a click into a folder or file pick and writes the chosen path, converted by
' swGlobals.GetUNCPath, into the Text of the control held in MyFieldToUpdate, which must be set
' before any click. After the text is written, each data binding on that control is pushed to its
' source, and its binding manager is suspended and resumed to refresh. ZFolderOnly chooses the
' folder dialog over the file dialog, and AllFiles chooses the file filter. In file mode, SFile
' receives the bare file name, and when AllowMultiSelect is on, UpdateAfterFilesSelected reports
' every chosen path.
Imports Melralin.Solutions.Globals

Public Class swFileOpen
    Private _MyField As System.Windows.Forms.Control
    Private _FolderOnly As Boolean
    Public AllFiles As Boolean = False
    Private _sFile As String
    ''' <summary>
    ''' One dialog of each kind is created with the control and reused on every click, so settings
    ''' not reassigned in OnClick carry over between clicks.
    ''' </summary>
    Private ofd As System.Windows.Forms.OpenFileDialog = New OpenFileDialog
    Private fbd As System.Windows.Forms.FolderBrowserDialog = New FolderBrowserDialog
    Public AllowMultiSelect As Boolean = False
    ''' <summary>
    ''' Raised only in file mode with multiselect on, after the field and its bindings are updated.
    ''' </summary>
    Public Event UpdateAfterFilesSelected(ByVal fileNames() As String)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> Public Property MyFieldToUpdate() As System.Windows.Forms.Control
        Get
            Return Me._MyField
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            Me._MyField = Value
        End Set
    End Property
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZFolderOnly() As Boolean
        Get
            Return Me._FolderOnly
        End Get
        Set(ByVal Value As Boolean)
            Me._FolderOnly = Value
        End Set
    End Property
    ''' <summary>
    ''' Set only after a successful file pick; a folder pick or a cancel leaves the previous value.
    ''' </summary>
    Public Property SFile() As String
        Get
            Return Me._sFile
        End Get
        Set(ByVal Value As String)
            Me._sFile = Value
        End Set
    End Property

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' The options are reapplied on each click, so changes to AllFiles or AllowMultiSelect
        ' between clicks take effect.
        Me.ofd.Multiselect = Me.AllowMultiSelect
        If Me.AllFiles = True Then
            Me.ofd.Filter = "Files(*.*)|*.*"
        Else
            Me.ofd.Filter = "Image Files(*.BMP;*.JPG;*.GIF;*.TIF)|*.BMP;*.JPG;*.GIF;*.TIF"
        End If
        ' FilterIndex counts from 1, and each filter string has a single entry.
        Me.ofd.FilterIndex = 1
        ' With False, the process's current directory is left at the folder of the chosen file.
        Me.ofd.RestoreDirectory = False
        Me.fbd.ShowNewFolderButton = False
        If Me.ZFolderOnly = True Then
            If Me.fbd.ShowDialog = DialogResult.OK Then
                Me.MyFieldToUpdate.Text = swGlobals.GetUNCPath(Me.fbd.SelectedPath)
                Dim b As System.Windows.Forms.Binding
                For Each b In Me.MyFieldToUpdate.DataBindings
                    ' WriteValue commits the new Text to the source now. SuspendBinding and
                    ' ResumeBinding then make the manager refresh its bound controls.
                    b.WriteValue()
                    b.BindingManagerBase.SuspendBinding()
                    b.BindingManagerBase.ResumeBinding()
                Next
            End If
        Else
            If Me.ofd.ShowDialog = DialogResult.OK Then
                Me.MyFieldToUpdate.Text = swGlobals.GetUNCPath(Me.ofd.FileName)
                ' Keeps only the part after the last "\" or "/". "C:\Pics\a.jpg" gives "a.jpg".
                ' With neither, LastIndexOfAny returns -1 and nothing is removed. With
                ' multiselect, this is the first chosen file only.
                Me._sFile = Me.ofd.FileName.Remove(0, Me.ofd.FileName.LastIndexOfAny({"\"c, "/"c}) + 1)
                Dim b As System.Windows.Forms.Binding
                For Each b In Me.MyFieldToUpdate.DataBindings
                    b.WriteValue()
                    b.BindingManagerBase.SuspendBinding()
                    b.BindingManagerBase.ResumeBinding()
                Next
                ' The event follows the binding updates, so handlers see the field already holding
                ' the first chosen path.
                If Me.AllowMultiSelect = True Then
                    RaiseEvent UpdateAfterFilesSelected(Me.ofd.FileNames)
                End If
            End If
        End If
    End Sub
End Class
