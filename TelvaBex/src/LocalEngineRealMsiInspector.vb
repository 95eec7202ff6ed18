' Opens an MSI package through msi.dll and reads ProductName, ProductVersion and Manufacturer from
' its Property table. Read owns the database handle, and ReadProperty opens and closes its own
' view and record for each property. A failing call gives an empty string, and a missing library
' or entry point leaves the info unreadable instead of throwing.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>Reads MSI package properties through msi.dll (read-only).
''' A missing or failing msi.dll entry point reads as "not readable".</summary>
Friend NotInheritable Class LocalEngineRealMsiInspector
    Implements ILocalEngineMsiInspector

    Public Function Read(path As String) As LocalEngineMsiInfo Implements ILocalEngineMsiInspector.Read
        Dim info As New LocalEngineMsiInfo()
        Dim database As IntPtr = IntPtr.Zero
        Try
            ' A zero persist pointer opens the database read-only, and a nonzero status returns
            ' the default info, which is unreadable.
            If MsiOpenDatabaseW(path, IntPtr.Zero, database) <> 0UI Then Return info
            info.ProductName = ReadProperty(database, "ProductName")
            info.ProductVersion = ReadProperty(database, "ProductVersion")
            info.Manufacturer = ReadProperty(database, "Manufacturer")
            ' Manufacturer alone never marks the package readable; a name or a version is
            ' required.
            info.Readable = info.ProductName <> "" OrElse info.ProductVersion <> ""
        Catch ex As DllNotFoundException
        Catch ex As EntryPointNotFoundException
        Catch ex As MarshalDirectiveException
        Finally
            ' Running in Finally closes the handle after an early Return or a caught exception
            ' too.
            If database <> IntPtr.Zero Then MsiCloseHandle(database)
        End Try
        Return info
    End Function

    Private Shared Function ReadProperty(database As IntPtr, name As String) As String
        Dim view As IntPtr = IntPtr.Zero
        Dim record As IntPtr = IntPtr.Zero
        Try
            ' The name is placed straight into the query text, and Read passes only fixed property
            ' names.
            If MsiDatabaseOpenViewW(database, "SELECT `Value` FROM `Property` WHERE `Property`='" & name & "'", view) <> 0UI Then Return ""
            If MsiViewExecute(view, IntPtr.Zero) <> 0UI Then Return ""
            If MsiViewFetch(view, record) <> 0UI Then Return ""
            Dim size As UInteger = 512UI
            Dim value As New StringBuilder(CInt(size))
            Dim result As UInteger = MsiRecordGetStringW(record, 1UI, value, size)
            ' Status 234 (more data) means the buffer was too small, and size then holds the
            ' needed length without the terminator, so a 600-character value is retried with a
            ' 601-character buffer and size 601.
            If result = 234UI Then
                value = New StringBuilder(CInt(size) + 1)
                size += 1UI
                result = MsiRecordGetStringW(record, 1UI, value, size)
            End If
            ' Any other status, including a second 234, reads as empty.
            If result <> 0UI Then Return ""
            Return value.ToString()
        Finally
            ' The record is released before the view it was fetched from.
            If record <> IntPtr.Zero Then MsiCloseHandle(record)
            If view <> IntPtr.Zero Then MsiCloseHandle(view)
        End Try
    End Function

    <DllImport("msi.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function MsiOpenDatabaseW(path As String, persist As IntPtr, ByRef database As IntPtr) As UInteger
    End Function
    <DllImport("msi.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function MsiDatabaseOpenViewW(database As IntPtr, query As String, ByRef view As IntPtr) As UInteger
    End Function
    <DllImport("msi.dll")>
    Private Shared Function MsiViewExecute(view As IntPtr, record As IntPtr) As UInteger
    End Function
    <DllImport("msi.dll")>
    Private Shared Function MsiViewFetch(view As IntPtr, ByRef record As IntPtr) As UInteger
    End Function
    <DllImport("msi.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function MsiRecordGetStringW(record As IntPtr, field As UInteger, value As StringBuilder, ByRef size As UInteger) As UInteger
    End Function
    <DllImport("msi.dll")>
    Private Shared Function MsiCloseHandle(handle As IntPtr) As UInteger
    End Function
End Class
