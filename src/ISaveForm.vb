' Declares two event-only interfaces, one for a save signal, one for validation.
Option Strict On
Public Module SaveFormEvents
    Public Interface ISaveForm
        Event SaveForm()
    End Interface
    Public Interface IValidateForm
        Event ValidateForm()
    End Interface
End Module
