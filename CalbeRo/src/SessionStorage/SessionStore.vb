Imports CalbeRo
Imports System.Data.SQLite
Imports System.IO

Namespace Global.SessionStorage
Friend Class SessionStore
    Private ReadOnly _DbFolder As String
    Private ReadOnly _connectionString As String

    Friend Sub New()
        Dim folder As String
#Disable Warning
        ' Almacenamiento local por usuario
        folder = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), "CalbeRo", "Data")
#Enable Warning
        ' CreateDirectory builds the whole path, including the CalbeRo parent, when it is
        ' missing.
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If

        _DbFolder = Path.Combine(folder, "sessions.db")

        ' Path COMPATIBLE con todas las versiones viejas
        _connectionString = String.Format("Data Source={0}", _DbFolder)

        ' Asegurar que la base existe
        Initialize()
    End Sub

    Private Sub Initialize()

        ' Crear el archivo si no existe
        If Not File.Exists(_DbFolder) Then
#Disable Warning
            ' CreateFile writes an empty database file, and it runs only when the file is missing,
            ' so existing data is never overwritten.
            SQLiteConnection.CreateFile(_DbFolder)
#Enable Warning
        End If

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            Using cmd = conn.CreateCommand()
                ' IF NOT EXISTS lets this run on every construction without touching existing
                ' rows.
                cmd.CommandText = "
                    CREATE TABLE IF NOT EXISTS Sessions (
                        Id INTEGER PRIMARY KEY AUTOINCREMENT,
                        ApiKey TEXT NOT NULL,
                        Name TEXT,
                        PhoneNumber TEXT,
                        Status TEXT
                    );
                "
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' ----------------------------------------------------
    ' SAVE
    ' ----------------------------------------------------
    Public Sub Save(ByVal session As MVWhatsAppSession)
        If session Is Nothing Then
            Throw New ArgumentNullException("session")
        End If

        If session.Id <= 0 Then
            Throw New ArgumentException("El Id de la sesión debe ser mayor que cero.", "session")
        End If

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            ' The delete and the insert share one transaction, so if the insert fails the earlier
            ' row is kept and the table is never left empty by a failed save.
            Using tran = conn.BeginTransaction()
                Try
                    Using cmd = conn.CreateCommand()
                        cmd.Transaction = tran
                        ' Every stored row is removed first, so after a successful Save the table
                        ' holds exactly one row, the one passed in.
                        cmd.CommandText = "DELETE FROM Sessions"
                        cmd.ExecuteNonQuery()
                    End Using

                    Using cmd = conn.CreateCommand()
                        cmd.Transaction = tran

                        ' The Id is written explicitly, so the AUTOINCREMENT value is never used;
                        ' the caller's Id becomes the row key.
                        cmd.CommandText = "
                            INSERT INTO Sessions (Id,ApiKey,Status,Name,PhoneNumber)
                            VALUES (@Id,@ApiKey,@Status,@Name,@PhoneNumber)
                        "

                        cmd.Parameters.AddWithValue("@Id", session.Id)
                        ' A blank or whitespace ApiKey becomes NULL here, which the NOT NULL
                        ' column rejects, so Save throws and the earlier row stays.
                        cmd.Parameters.AddWithValue("@ApiKey", NZ(session.ApiKey))
                        cmd.Parameters.AddWithValue("@Status", NZ(session.Status))
                        cmd.Parameters.AddWithValue("@Name", NZ(session.Name))
                        cmd.Parameters.AddWithValue("@PhoneNumber", NZ(session.PhoneNumber))

                        cmd.ExecuteNonQuery()
                    End Using

                    tran.Commit()

                Catch
                    ' A failing Rollback is swallowed so that the Throw below passes on the
                    ' exception from the delete or insert, not the rollback error.
                    Try
                        tran.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ' ----------------------------------------------------
    ' READ
    ' ----------------------------------------------------
    Public Function Find(ByVal id As Integer) As MVWhatsAppSession

        ' Save rejects ids of zero or less, so no such row can come from it. The lookup is skipped
        ' and Nothing is returned.
        If id <= 0 Then
            Return Nothing
        End If

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            Using cmd = conn.CreateCommand()
                cmd.CommandText = "SELECT * FROM Sessions WHERE Id=@Id"
                cmd.Parameters.AddWithValue("@Id", id)

                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        Return FromReader(reader)
                    End If
                End Using
            End Using
        End Using

        Return Nothing
    End Function

    Public Function LoadFirst() As MVWhatsAppSession
        Dim session As MVWhatsAppSession

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            Using cmd = conn.CreateCommand()
                ' Only rows whose Status is exactly 'Ready' match, and when several do, the one
                ' with the highest Id is returned. The comparison is case-sensitive, so 'ready'
                ' does not match.
                cmd.CommandText = "SELECT * FROM Sessions WHERE Status='Ready' AND Id IS NOT NULL ORDER BY Id DESC LIMIT 1"

                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        session = FromReader(reader)
                        Return session
                    End If
                End Using
            End Using
        End Using

        Return Nothing
    End Function

    Public Function GetAll() As List(Of MVWhatsAppSession)

        Dim list As New List(Of MVWhatsAppSession)()

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            Using cmd = conn.CreateCommand()
                ' There is no ORDER BY, so the row order is not defined. An empty table gives an
                ' empty list, never Nothing.
                cmd.CommandText = "SELECT * FROM Sessions"

                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        list.Add(FromReader(reader))
                    End While
                End Using
            End Using
        End Using

        Return list
    End Function

    ' ----------------------------------------------------
    ' EXISTS
    ' ----------------------------------------------------
    Public Function Exists(id As Integer) As Boolean

        ' Ids of zero or less are never written by Save, so False is returned without opening the
        ' database.
        If id <= 0 Then
            Return False
        End If

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            Using cmd = conn.CreateCommand()
                cmd.CommandText = "SELECT COUNT(*) FROM Sessions WHERE Id=@Id"
                cmd.Parameters.AddWithValue("@Id", id)

                Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
            End Using
        End Using
    End Function

    Public Function CountSessions() As Boolean
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            Using cmd = conn.CreateCommand()
                cmd.CommandText = "SELECT COUNT(*) FROM Sessions WHERE Status='Ready'"

                ' Gives True when at least one row has Status 'Ready', not a row count.
                Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
            End Using
        End Using
    End Function

    ' ----------------------------------------------------
    ' DELETE
    ' ----------------------------------------------------
    Public Sub Delete(Id As Integer)
        ' Ids of zero or less are ignored without error.
        If Id <= 0 Then
            Return
        End If
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            Using cmd = conn.CreateCommand()
                cmd.CommandText = "DELETE FROM Sessions WHERE Id=@Id"
                cmd.Parameters.AddWithValue("@Id", Id)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Removes the current session, the one LoadFirst returns; nothing happens when there is none.
    ''' </summary>
    Public Sub DeleteCurrent()
        Dim current = LoadFirst()
        If current IsNot Nothing Then Delete(current.Id)
    End Sub

    ' ----------------------------------------------------
    ' CLEAR
    ' ----------------------------------------------------

#Disable Warning BC42301 ' Un comentario XML no ha generado ningún error. Compruebe que está en la posición correcta: hay un problema con la sintaxis XML o el comentario no se encuentra en el punto en el que el lenguaje XML es válido.
    ''' <summary>
    ''' MÉTODO LEGACY: Borra TODAS las sesiones.
    ''' NO usar en producción multi-sesión.
    ''' </summary>
#Enable Warning BC42301 ' Un comentario XML no ha generado ningún error. Compruebe que está en la posición correcta: hay un problema con la sintaxis XML o el comentario no se encuentra en el punto en el que el lenguaje XML es válido.
    Public Sub ClearAll()

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            Using cmd = conn.CreateCommand()
                cmd.CommandText = "DELETE FROM Sessions"
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub CreateTable()

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            Using cmd = conn.CreateCommand()
                cmd.CommandText = "CREATE TABLE IF NOT EXISTS Sessions (Id INTEGER PRIMARY KEY AUTOINCREMENT, ApiKey TEXT NOT NULL, Name TEXT, PhoneNumber TEXT, Status TEXT);"
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub


    ' ----------------------------------------------------
    ' Helpers
    ' ----------------------------------------------------
#Disable Warning BC42301 ' Un comentario XML no ha generado ningún error. Compruebe que está en la posición correcta: hay un problema con la sintaxis XML o el comentario no se encuentra en el punto en el que el lenguaje XML es válido.
    ''' <summary>
    ''' Mapea una fila del SqliteDataReader a una instancia MVWhatsAppSession.
    ''' </summary>
    ''' <param name="r">El <see langword="SqliteDataReader"/> que contiene los datos de la sesión. No debe ser <see langword="null"/>.</param>
    ''' <returns>Un objeto MVWhatsAppSession que representa los datos de la sesión extraídos del lector.</returns>
#Enable Warning BC42301 ' Un comentario XML no ha generado ningún error. Compruebe que está en la posición correcta: hay un problema con la sintaxis XML o el comentario no se encuentra en el punto en el que el lenguaje XML es válido.
    Private Function FromReader(ByVal r As SQLiteDataReader) As MVWhatsAppSession
        Dim session As New MVWhatsAppSession
        ' SQLite returns the Id as a 64-bit integer. Save only writes Integer values, so the Int32
        ' conversion fits for rows written by this class.
        session.Id = Convert.ToInt32(r("Id"))
        ' Columns are looked up by name, so the SELECT statements must return these five columns.
        session.ApiKey = ToNullableString(r("ApiKey"))
        session.Status = ToNullableString(r("Status"))
        session.Name = ToNullableString(r("Name"))
        session.PhoneNumber = ToNullableString(r("PhoneNumber"))
        Return session
    End Function

    Private Function NZ(ByVal o As String) As Object
        If String.IsNullOrWhiteSpace(o) Then
            Return DBNull.Value
        End If
        ' Stored text is trimmed, so "  Juan " is saved as "Juan" and "   " is saved as NULL.
        Return o.Trim()
    End Function

#Disable Warning BC42301 ' Un comentario XML no ha generado ningún error. Compruebe que está en la posición correcta: hay un problema con la sintaxis XML o el comentario no se encuentra en el punto en el que el lenguaje XML es válido.
    ''' <summary>
    ''' Convierte un valor en una cadena, devolviendo Nothing si el valor es DBNull o Nothing.
    ''' </summary>
    ''' <remarks>Usa este método para convertir de forma segura los valores de la base de datos en cadenas que pueden ser nulas. Al devolver Nothing, facilita el manejo coherente de valores perdidos o nulos en la capa de datos.</remarks>
    ''' <param name="o">El valor que se va a convertir. Puede ser <see langword="null"/> o <see cref="System.DBNull.Value"/>.</param>
    ''' <returns>La representación de cadena de <paramref name="o"/> o <see langword="null"/> si <paramref name="o"/> es <see cref="System.DBNull.Value"/> o <see langword="null"/>.</returns>
#Enable Warning BC42301 ' Un comentario XML no ha generado ningún error. Compruebe que está en la posición correcta: hay un problema con la sintaxis XML o el comentario no se encuentra en el punto en el que el lenguaje XML es válido.
    ''' <summary>
    ''' Text columns come back as Nothing for NULL and as the stored string otherwise.
    ''' </summary>
    Private Function ToNullableString(ByVal o As Object) As String
        If o Is Nothing OrElse o Is DBNull.Value Then
            Return Nothing
        Else
            Return Convert.ToString(o)
        End If
    End Function
End Class
End Namespace
