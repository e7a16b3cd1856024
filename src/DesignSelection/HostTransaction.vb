Imports System.ComponentModel.Design

Namespace DesignSelection
    ''' <summary>
    ''' Transaction that notifies the design host when it is committed or cancelled.
    ''' </summary>
    Friend Class HostTransaction

        Inherits DesignerTransaction

        Private _host As DesignHost = Nothing

        ''' <summary>
        ''' Commit the <see cref="DesignerTransaction" />.
        ''' </summary>
        Protected Overrides Sub OnCommit()
            ' Closing always precedes Closed; True marks a commit.
            _host.OnTransactionClosing(True)
            _host.OnTransactionClosed(True)
        End Sub 'OnCommit

        ''' <summary>
        ''' Cancel the <see cref="DesignerTransaction" />.
        ''' </summary>
        Protected Overrides Sub OnCancel()
            ' False tells the host the transaction was cancelled.
            _host.OnTransactionClosing(False)
            _host.OnTransactionClosed(False)
        End Sub 'OnCancel

        ''' <summary>
        ''' Both constructors set the host, which the commit and cancel overrides rely on.
        ''' </summary>
        Public Sub New(ByVal host As DesignHost, ByVal description As String)
            MyBase.New(description)
            _host = host
        End Sub 'New

        Public Sub New(ByVal host As DesignHost)
            MyBase.New()
            _host = host
        End Sub 'New

    End Class 'HostTransaction

End Namespace
