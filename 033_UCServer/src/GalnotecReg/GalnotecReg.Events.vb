Option Strict Off
Option Explicit On

Namespace GalnotecReg

    ''' <summary>Handles the CreateSerialCompleted event of the proxy.</summary>
    Public Delegate Sub CreateSerialCompletedEventHandler(ByVal sender As Object, ByVal e As CreateSerialCompletedEventArgs)

    ''' <summary>The result of an asynchronous CreateSerial call; Result raises the call's error, if any.</summary>
    Partial Public Class CreateSerialCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>Handles the DeleteLicensesCompleted event of the proxy.</summary>
    Public Delegate Sub DeleteLicensesCompletedEventHandler(ByVal sender As Object, ByVal e As DeleteLicensesCompletedEventArgs)

    ''' <summary>The result of an asynchronous DeleteLicenses call; Result raises the call's error, if any.</summary>
    Partial Public Class DeleteLicensesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Integer)
            End Get
        End Property
    End Class

    ''' <summary>Handles the CreateSerial1Completed event of the proxy.</summary>
    Public Delegate Sub CreateSerial1CompletedEventHandler(ByVal sender As Object, ByVal e As CreateSerial1CompletedEventArgs)

    ''' <summary>The result of an asynchronous CreateSerial1 call; Result raises the call's error, if any.</summary>
    Partial Public Class CreateSerial1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>Handles the RegisterUCCompleted event of the proxy.</summary>
    Public Delegate Sub RegisterUCCompletedEventHandler(ByVal sender As Object, ByVal e As RegisterUCCompletedEventArgs)

    ''' <summary>The result of an asynchronous RegisterUC call; Result raises the call's error, if any.</summary>
    Partial Public Class RegisterUCCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), String())
            End Get
        End Property
    End Class

    ''' <summary>Handles the RegisterUC1Completed event of the proxy.</summary>
    Public Delegate Sub RegisterUC1CompletedEventHandler(ByVal sender As Object, ByVal e As RegisterUC1CompletedEventArgs)

    ''' <summary>The result of an asynchronous RegisterUC1 call; Result raises the call's error, if any.</summary>
    Partial Public Class RegisterUC1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), String())
            End Get
        End Property
    End Class

    ''' <summary>Handles the RegisterUC2Completed event of the proxy.</summary>
    Public Delegate Sub RegisterUC2CompletedEventHandler(ByVal sender As Object, ByVal e As RegisterUC2CompletedEventArgs)

    ''' <summary>The result of an asynchronous RegisterUC2 call; Result raises the call's error, if any.</summary>
    Partial Public Class RegisterUC2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), String())
            End Get
        End Property
    End Class

    ''' <summary>Handles the RegisterUC3Completed event of the proxy.</summary>
    Public Delegate Sub RegisterUC3CompletedEventHandler(ByVal sender As Object, ByVal e As RegisterUC3CompletedEventArgs)

    ''' <summary>The result of an asynchronous RegisterUC3 call; Result raises the call's error, if any.</summary>
    Partial Public Class RegisterUC3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), String())
            End Get
        End Property
    End Class

    ''' <summary>Handles the RegisterUC4Completed event of the proxy.</summary>
    Public Delegate Sub RegisterUC4CompletedEventHandler(ByVal sender As Object, ByVal e As RegisterUC4CompletedEventArgs)

    ''' <summary>The result of an asynchronous RegisterUC4 call; Result raises the call's error, if any.</summary>
    Partial Public Class RegisterUC4CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), String())
            End Get
        End Property
    End Class

    ''' <summary>Handles the RegisterXmlCompleted event of the proxy.</summary>
    Public Delegate Sub RegisterXmlCompletedEventHandler(ByVal sender As Object, ByVal e As RegisterXmlCompletedEventArgs)

    ''' <summary>The result of an asynchronous RegisterXml call; Result raises the call's error, if any.</summary>
    Partial Public Class RegisterXmlCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Xml.XmlElement
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), System.Xml.XmlElement)
            End Get
        End Property
    End Class

    ''' <summary>Handles the RegisterCompleted event of the proxy.</summary>
    Public Delegate Sub RegisterCompletedEventHandler(ByVal sender As Object, ByVal e As RegisterCompletedEventArgs)

    ''' <summary>The result of an asynchronous Register call; Result raises the call's error, if any.</summary>
    Partial Public Class RegisterCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

End Namespace
