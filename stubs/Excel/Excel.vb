' Stand-in for Excel, a host program that cannot run on this machine. It takes the place of the
' Excel interop assembly for RunExcelMacro: it runs no VBA, it only reports each call it gets on
' standard output. Application carries the ProgId that CreateObject asks for, so that Mono, which
' has no COM, makes this class instead.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Excel.Application")>
Public Class Application
#Region "Properties"
    Private _bolVisible As Boolean
    Private ReadOnly _objWorkbooks As New Workbooks
#End Region
#Region "Properties - Get/Set"
    Public Property Visible As Boolean
        Get
            Return _bolVisible
        End Get
        Set(value As Boolean)
            _bolVisible = value
            Console.WriteLine("Excel: Visible=" & value.ToString)
        End Set
    End Property
    Public ReadOnly Property Workbooks As Workbooks
        Get
            Return _objWorkbooks
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Reports the macro name and each argument; no macro is run.
    ''' </summary>
    Public Function Run(Macro As Object, ParamArray Args() As Object) As Object
        Console.WriteLine("Excel: Run " & Macro.ToString)
        For Each objArg As Object In Args
            Console.WriteLine("Excel:   Arg " & objArg.ToString)
        Next
        Return Nothing
    End Function
End Class

Public Class Workbooks
    ''' <summary>
    ''' Raises the file-not-found error that Excel raises when the file does not exist.
    ''' </summary>
    Public Function Open(Filename As String) As Workbook
        Console.WriteLine("Excel: Open " & Filename)
        If Not File.Exists(Filename) Then Throw New COMException("'" & Filename & "' could not be found.", &H800A03EC)
        Return New Workbook
    End Function
End Class

Public Class Workbook
    Public Sub Close(Optional SaveChanges As Object = Nothing)
        Console.WriteLine("Excel: Close SaveChanges=" & If(SaveChanges Is Nothing, "", SaveChanges.ToString))
    End Sub
End Class
