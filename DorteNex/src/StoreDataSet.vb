' Keeps the program's activation record in one encrypted file beside the executable and exposes it
' as a shared Settings dataset. The Ds property loads the file once, decrypting it and rebuilding
' the dataset from XML with its schema. Each save or update method changes the SystemActivation
' table in memory, serializes the whole dataset back to XML and rewrites the encrypted file. The
' update methods all act on the first row, so Save_Activation_Info must have stored a row first.
Imports System.IO

Public Class StoreDataSet
    Private Const SecFileName As String = "UserLic.dll"
    Public Shared dataset As Settings
    ''' <summary>
    ''' The same key bytes are used for every decrypt in Ds and every encrypt in the writers, so a
    ''' file written with one key can only be read with that key.
    ''' </summary>
    Private Shared passwordBytes As Byte() = System.Text.Encoding.UTF8.GetBytes("YOUR_PASSWORD_HERE")

    ''' <summary>
    ''' Combines the executable's folder with SecFileName, so an executable in folder D gives
    ''' D\UserLic.dll.
    ''' </summary>
    Private Shared ReadOnly Property StorePath() As String
        Get
            Dim path As String = Application.ExecutablePath
            Dim curdir__1 As String = System.IO.Path.GetDirectoryName(path)
            Return System.IO.Path.Combine(curdir__1, SecFileName)
        End Get
    End Property

    ''' <summary>
    ''' Goes through Ds, so the first access to the table also triggers the load from disk.
    ''' </summary>
    Public Shared ReadOnly Property StoredaTable() As Settings.SystemActivationDataTable
        Get

            Return StoreDataSet.Ds.SystemActivation
        End Get
    End Property

    ''' <summary>
    ''' Loads only while dataset is Nothing. With no file, the result is an empty Settings. Any
    ''' exception from decrypting or reading is caught, and the empty or partly filled dataset is
    ''' returned and kept, so later calls do not try the file again.
    ''' </summary>
    Public Shared ReadOnly Property Ds() As Settings
        Get
            Try
                If dataset Is Nothing Then
                    dataset = New Settings()

                    If File.Exists(StorePath) Then
                        ' Decrypt the .dll file with AES
                        Dim dllPath As Byte() = File.ReadAllBytes(StorePath)
                        Dim dll As Byte() = dllPath
                        Dim x386 As Byte() = dll
                        Dim data As Byte() = Encrypted_Decrypted.AES_Decrypt(x386, passwordBytes)

                        ' Read the XML data with its schema
                        dataset.ReadXml(New MemoryStream(data), XmlReadMode.ReadSchema)
                    End If


                End If
            Catch ex As Exception

            End Try

            Return dataset
        End Get
    End Property

    ''' <summary>
    ''' Tests only whether the file exists, not whether it decrypts or holds a row.
    ''' </summary>
    Public Shared Function Check_Activation_File() As Boolean
        If File.Exists(StorePath) Then
            Return True
        Else
            Return False

        End If
    End Function

    ''' <summary>
    ''' Appends a new row rather than replacing one, and stamps System_date with the current time.
    ''' Expiry and trial days are stored only when ActivationType is exactly "Trail Version".
    ''' ActivationModule is stored only when non-empty, and unset columns keep their defaults.
    ''' </summary>
    Public Shared Sub Save_Activation_Info(System_ACTIVATION As String, System_Serial As String, System_onwer As String, ActivationType As String, System_ActivationDate As String, System_TrailDays As String, System_Expiredate As String, LicFlag As Boolean, lastonlinecheck As String, nextonlineckeck As String, Optional ActivationModule As String = "")
        Try
            Dim da As DataRow = StoredaTable.NewRow()
            da("System_ACTIVATION") = System_ACTIVATION
            da("System_Serial") = System_Serial
            da("System_date") = DateTime.Now
            da("System_onwer") = System_onwer
            da("ActivationType") = ActivationType
            If ActivationType = "Trail Version" Then
                da("System_Expiredate") = System_Expiredate
                da("System_TrailDays") = System_TrailDays
            End If
            da("lic_flg") = LicFlag
            da("lastonlinecheck") = lastonlinecheck
            da("nextonlineckeck") = nextonlineckeck
            If ActivationModule <> String.Empty Then
                da("ActivationModule") = ActivationModule
            End If

            StoredaTable.Rows.Add(da)
            ' Commits the new row so the in-memory table matches what is about to be written.
            StoredaTable.AcceptChanges()

            Dim msdata As New MemoryStream()
            ' Writes the schema with the data so Ds can rebuild the typed tables through
            ' XmlReadMode.ReadSchema.
            Ds.WriteXml(msdata, XmlWriteMode.WriteSchema)

            If File.Exists(StorePath) Then
                File.Delete(StorePath)
            End If

            File.WriteAllBytes(StorePath, Encrypted_Decrypted.AES_Encrypt(msdata.GetBuffer(), passwordBytes))
        Catch ex As Exception
            ' Passes any failure, such as a bad column value or a file error, on to the caller.
            Throw ex

        End Try

    End Sub


    ''' <summary>
    ''' Edits the first row only. On an empty table Rows(0) throws, and the error reaches the
    ''' caller.
    ''' </summary>
    Public Shared Sub Update_ExpireDate(ActivationType As String, System_Expiredate As String)
        Try
            Dim da As DataRow = StoredaTable.Rows(0)

            da("ActivationType") = ActivationType
            da("System_Expiredate") = System_Expiredate

            StoredaTable.AcceptChanges()

            Dim msdata As New MemoryStream()
            Ds.WriteXml(msdata, XmlWriteMode.WriteSchema)

            If File.Exists(StorePath) Then
                File.Delete(StorePath)
            End If

            File.WriteAllBytes(StorePath, Encrypted_Decrypted.AES_Encrypt(msdata.GetBuffer(), passwordBytes))
        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    Public Shared Sub Update_LicenseStatus(LIC_FLG As Boolean)
        Try
            Dim da As DataRow = StoredaTable.Rows(0)

            ' DataColumnCollection falls back to a case-insensitive name match, so "LIC_FLG"
            ' reaches the same column that Save_Activation_Info writes as "lic_flg".
            da("LIC_FLG") = LIC_FLG
            StoredaTable.AcceptChanges()

            Dim msdata As New MemoryStream()
            Ds.WriteXml(msdata, XmlWriteMode.WriteSchema)

            If File.Exists(StorePath) Then
                File.Delete(StorePath)
            End If

            File.WriteAllBytes(StorePath, Encrypted_Decrypted.AES_Encrypt(msdata.GetBuffer(), passwordBytes))
        Catch ex As Exception
            Throw ex

        End Try

    End Sub
    ''' <summary>
    ''' Same pattern as Update_ExpireDate but replaces only ActivationType.
    ''' </summary>
    Public Shared Sub Update_ActivationType(ActivationType As String)
        Try
            Dim da As DataRow = StoredaTable.Rows(0)

            da("ActivationType") = ActivationType
            StoredaTable.AcceptChanges()

            Dim msdata As New MemoryStream()
            Ds.WriteXml(msdata, XmlWriteMode.WriteSchema)

            If File.Exists(StorePath) Then
                File.Delete(StorePath)
            End If

            File.WriteAllBytes(StorePath, Encrypted_Decrypted.AES_Encrypt(msdata.GetBuffer(), passwordBytes))
        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Replaces ActivationModule on the first row, including with an empty string, unlike
    ''' Save_Activation_Info, which skips an empty value.
    ''' </summary>
    Public Shared Sub Update_ActivationModule(ActivationModule As String)
        Try
            Dim da As DataRow = StoredaTable.Rows(0)

            da("ActivationModule") = ActivationModule
            StoredaTable.AcceptChanges()

            Dim msdata As New MemoryStream()
            Ds.WriteXml(msdata, XmlWriteMode.WriteSchema)

            If File.Exists(StorePath) Then
                File.Delete(StorePath)
            End If

            File.WriteAllBytes(StorePath, Encrypted_Decrypted.AES_Encrypt(msdata.GetBuffer(), passwordBytes))
        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Overwrites System_Serial on the first row and re-encrypts the whole dataset.
    ''' </summary>
    Public Shared Sub Update_MachineSerial(MachineSerial As String)
        Try
            Dim da As DataRow = StoredaTable.Rows(0)

            da("System_Serial") = MachineSerial
            StoredaTable.AcceptChanges()

            Dim msdata As New MemoryStream()
            Ds.WriteXml(msdata, XmlWriteMode.WriteSchema)

            If File.Exists(StorePath) Then
                File.Delete(StorePath)
            End If

            File.WriteAllBytes(StorePath, Encrypted_Decrypted.AES_Encrypt(msdata.GetBuffer(), passwordBytes))
        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Does nothing when the table is empty. Otherwise AcceptChanges after Delete removes the first
    ''' row outright. With a single row, the rewritten file holds an empty table, so
    ''' Check_Activation_File still returns True.
    ''' </summary>
    Public Shared Sub Delete_Activation_Info()
        Try
            If StoredaTable.Rows.Count > 0 Then
                Dim da As DataRow = StoredaTable.Rows(0)
                da.Delete()
                StoredaTable.AcceptChanges()
                Dim msdata As New MemoryStream()
                Ds.WriteXml(msdata, XmlWriteMode.WriteSchema)
                If File.Exists(StorePath) Then
                    File.Delete(StorePath)
                End If

                File.WriteAllBytes(StorePath, Encrypted_Decrypted.AES_Encrypt(msdata.GetBuffer(), passwordBytes))
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
