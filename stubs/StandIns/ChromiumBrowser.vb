' Stand-in for the Chromium browser control (CefSharp.WinForms) used by QBOnlineHelper's AuthFormChrome.
' Its native engine does not run here: the control draws nothing, and loading an address only makes
' it the current address and raises AddressChanged, so the form sees the sign-in redirect.
Namespace CefSharp

    Public Class AddressChangedEventArgs
        Inherits EventArgs

        Public Sub New(address As String)
            Me.Address = address
        End Sub

        Public ReadOnly Property Address As String

    End Class

End Namespace

Namespace CefSharp.WinForms

    Public Class ChromiumWebBrowser
        Inherits Control

        Private currentAddress As String

        Public Sub New(address As String)
            currentAddress = address
        End Sub

        Public ReadOnly Property Address As String
            Get
                Return currentAddress
            End Get
        End Property

        Public Event AddressChanged As EventHandler(Of AddressChangedEventArgs)

        Public Sub Load(address As String)
            currentAddress = address
            RaiseEvent AddressChanged(Me, New AddressChangedEventArgs(address))
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            BeginInvoke(New Action(Sub() Load(currentAddress)))
        End Sub

    End Class

End Namespace
