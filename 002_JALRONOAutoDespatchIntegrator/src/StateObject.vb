' Pairs a socket with a receive buffer of BufferSize + 1 bytes and a StringBuilder.
Imports System.Net.Dns
Imports System.Net.Sockets
Imports System.Text
Imports Microsoft.VisualBasic
Imports System

Public Class StateObject
Public workSocket As Socket = Nothing
Public Const BufferSize As Integer = 1024
Public buffer(BufferSize) As Byte
Public sb As New StringBuilder
End Class
