' Supplies a COM-visible asynchronous-operation object whose only stored state is a status code
' fixed at 30 when the object is created. MyIMContactMgr.Lookup returns one of these to its caller
' and hands the same instance to the lookup callback, so both see the same StatusCode.
Imports Microsoft.Office.Uc
Imports System.Runtime.InteropServices

<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class MyAsynchronousOperation
    Implements AsynchronousOperation

    ''' <summary>
    ''' Assigned only here and never changed, so StatusCode returns it unchanged.
    ''' </summary>
    Private m_StatusCode As Integer = 30

    Public ReadOnly Property StatusCode() As Integer Implements AsynchronousOperation.StatusCode
        Get
            Return m_StatusCode
        End Get
    End Property

    Public ReadOnly Property AsyncState() As Object Implements AsynchronousOperation.AsyncState
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public Sub CancelOperation() Implements AsynchronousOperation.CancelOperation
        Throw New NotImplementedException
    End Sub

    Public ReadOnly Property DiagnosticCode() As Integer Implements AsynchronousOperation.DiagnosticCode
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public ReadOnly Property IsCompleted() As Boolean Implements AsynchronousOperation.IsCompleted
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public ReadOnly Property IsSucceeded() As Boolean Implements AsynchronousOperation.IsSucceeded
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public ReadOnly Property IsCancelable() As Boolean Implements AsynchronousOperation.IsCancelable
        Get
            Throw New NotImplementedException
        End Get
    End Property
End Class
