' Stand-in for System.Data.OleDb.OleDbConnectionStringBuilder, compiled into OBVOVAN itself:
' Mono's throws "OleDb is not implemented" from its constructor. It only builds the string.
Imports System.Data.Common

Namespace Global.System.Data.OleDb

    Public Class OleDbConnectionStringBuilder
        Inherits DbConnectionStringBuilder

        Public Property DataSource As String
            Get
                Return CStr(Me("Data Source"))
            End Get
            Set(value As String)
                Me("Data Source") = value
            End Set
        End Property

        Public Property Provider As String
            Get
                Return CStr(Me("Provider"))
            End Get
            Set(value As String)
                Me("Provider") = value
            End Set
        End Property

    End Class

End Namespace
