' Restores a SQL Server database from a backup file and defines small helper types: column-map
' pairs for grids, display/value items for list controls, a failure-handler delegate and a form
' resizer. RestoreDataBase uses its own connection to master. It puts the target database into
' single-user mode, restores over it, then returns it to multi-user mode, and it reports the
' outcome as a string instead of throwing. EvnolorResizer works in two steps. FindAllControls must
' run once at the original layout to record each control's size and position as fractions of its
' parent, and ResizeAllControls later reapplies those fractions to the current parent sizes.
Imports System.Data.SqlClient
Imports System.Management
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Data.OleDb

Partial Public Class EvnolorLibalary

#Region "ImportTableToExcell"
    Public Function RestoreDataBase(ByVal Server As String, ByVal AccessPort As Int32,
                             ByVal DatabaseName As String, ByVal UserID As String, ByVal UserPassword As String, ByVal BackupFilePath As String, ByVal DataBaseFolderPath As String) As String
        ' Both objects are declared outside the Try so the Catch can reuse the same connection to
        ' put the database back into multi-user mode.
        Dim CMD As New SqlCommand()
        Dim cn As New SqlConnection()
        ' Closing brackets are doubled so the name can sit inside [ ] in the ALTER statements, for
        ' example a]b becomes [a]]b]. A null name becomes an empty string here.
        Dim SafeName As String = If(DatabaseName, "").Replace("]", "]]")
        Try
            Dim csb As New SqlConnectionStringBuilder()
            ' SQL Server takes host and port as host,port, so server MyServer with port 1433 gives
            ' MyServer,1433.
            csb.DataSource = If(Server, "") & "," & AccessPort
            ' A client without the NetworkLibrary keyword throws NotImplementedException; it speaks TCP anyway.
            Try : csb.NetworkLibrary = "DBMSSOCN" : Catch exLib As NotImplementedException : End Try
            ' The connection targets master because a database cannot be restored while this
            ' session is using it.
            csb.InitialCatalog = "master"
            csb.UserID = If(UserID, "")
            csb.Password = If(UserPassword, "")
            cn.ConnectionString = csb.ConnectionString
            cn.Open()


            ' ROLLBACK IMMEDIATE ends other sessions and rolls back their open work, so existing
            ' users cannot block the restore; the 300-second timeout allows for a long rollback.
            CMD = New SqlCommand("ALTER DATABASE [" & SafeName & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE", cn)
            CMD.CommandTimeout = 300
            CMD.ExecuteNonQuery()
            ' REPLACE overwrites the existing database, RECOVERY leaves it online, and the MOVE
            ' clauses place its files in DataBaseFolderPath. The logical file names must be the
            ' database name and name_log; a backup with other logical names fails here and ends in
            ' the Catch.
            CMD = New SqlCommand("RESTORE DATABASE @DatabaseName FROM DISK = @BackupFilePath WITH Move @DataName To @DataFile , Move @LogName To @LogFile , REPLACE, RECOVERY ", cn)
            CMD.Parameters.AddWithValue("@DatabaseName", DatabaseName)
            CMD.Parameters.AddWithValue("@BackupFilePath", BackupFilePath)
            CMD.Parameters.AddWithValue("@DataName", DatabaseName)
            ' DatabaseName Shop and folder D:\Data give D:\Data\Shop.mdf and D:\Data\Shop.ldf; a
            ' folder that already ends in a backslash yields a doubled separator.
            CMD.Parameters.AddWithValue("@DataFile", DataBaseFolderPath & "\" & DatabaseName & ".mdf")
            CMD.Parameters.AddWithValue("@LogName", DatabaseName & "_log")
            CMD.Parameters.AddWithValue("@LogFile", DataBaseFolderPath & "\" & DatabaseName & ".ldf")
            CMD.CommandTimeout = 300
            CMD.ExecuteNonQuery()

            ' Normal access is restored only after a successful restore, and the success result is
            ' a fixed message string.
            CMD = New SqlCommand("ALTER DATABASE [" & SafeName & "] SET MULTI_USER WITH ROLLBACK IMMEDIATE", cn)
            CMD.CommandTimeout = 300
            CMD.ExecuteNonQuery()

            cn.Close()
            Return "تمت عملية الإستعادة بنجاح"
        Catch ex As Exception
            ' The Catch resets the database to multi-user mode so a failed restore does not leave
            ' it locked to one session. It uses the default command timeout, and the original
            ' exception's message is returned either way.
            Try
                CMD = New SqlCommand("ALTER DATABASE [" & SafeName & "] SET MULTI_USER WITH ROLLBACK IMMEDIATE", cn)
                CMD.ExecuteNonQuery()
                cn.Close()
                Return ex.Message
            Catch exx As Exception
                ' This path is also taken when the first Open failed, because the reset command
                ' cannot run on a closed connection.
                cn.Close()
                Return ex.Message
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Pairs a DataTable column with a DataGridView cell name. BuildDataGridViewColumnMap builds a
    ''' list of these once per grid, and that list is reused for every row.
    ''' </summary>
    Private Class DataGridViewColumnMapItem
        Public Column As DataColumn
        Public CellName As String
        Public Sub New(ByVal Column As DataColumn, ByVal CellName As String)
            Me.Column = Column
            Me.CellName = CellName
        End Sub
    End Class
    ''' <summary>
    ''' Pairs a DataTable column with a DevExpress GridColumn. BuildDxGridViewColumnMap builds a
    ''' list of these once per grid view for the row-copy loop.
    ''' </summary>
    Private Class DxGridViewColumnMapItem
        Public Column As DataColumn
        Public GridColumn As DevExpress.XtraGrid.Columns.GridColumn
        Public Sub New(ByVal Column As DataColumn, ByVal GridColumn As DevExpress.XtraGrid.Columns.GridColumn)
            Me.Column = Column
            Me.GridColumn = GridColumn
        End Sub
    End Class
#Region "ClassMyLIst"
    ''' <summary>
    ''' A list or combo item: ToString returns Display, so a control that shows items through
    ''' ToString shows that text while Value1 travels with the item.
    ''' </summary>
    Public Class MyList1
        Public Display As String
        Public Value1 As String
        Sub New(ByVal DisplayMember As String, ByVal ValueMember1 As String)
            Display = DisplayMember
            Value1 = ValueMember1
        End Sub
        Public Overrides Function ToString() As String
            Return Display
        End Function
    End Class
    ''' <summary>
    ''' Same pattern with two carried values; MyList3 to MyList5 extend it to three, four and five
    ''' values.
    ''' </summary>
    Public Class MyList2
        Public Display As String
        Public Value1 As String
        Public Value2 As String
        Sub New(ByVal DisplayMember As String, ByVal ValueMember1 As String, ByVal ValueMember2 As String)
            Display = DisplayMember
            Value1 = ValueMember1
            Value2 = ValueMember2
        End Sub
        Public Overrides Function ToString() As String
            Return Display
        End Function
    End Class
    Public Class MyList3
        Public Display As String
        Public Value1 As String
        Public Value2 As String
        Public Value3 As String

        Sub New(ByVal DisplayMember As String, ByVal ValueMember1 As String, ByVal ValueMember2 As String, ByVal ValueMember3 As String)
            Display = DisplayMember
            Value1 = ValueMember1
            Value2 = ValueMember2
            Value3 = ValueMember3
        End Sub
        Public Overrides Function ToString() As String
            Return Display
        End Function
    End Class
    Public Class MyList4
        Public Display As String
        Public Value1 As String
        Public Value2 As String
        Public Value3 As String
        Public Value4 As String

        Sub New(ByVal DisplayMember As String, ByVal ValueMember1 As String, ByVal ValueMember2 As String, ByVal ValueMember3 As String, ByVal ValueMember4 As String)
            Display = DisplayMember
            Value1 = ValueMember1
            Value2 = ValueMember2
            Value3 = ValueMember3
            Value4 = ValueMember4
        End Sub
        Public Overrides Function ToString() As String
            Return Display
        End Function
    End Class
    Public Class MyList5
        Public Display As String
        Public Value1 As String
        Public Value2 As String
        Public Value3 As String
        Public Value4 As String
        Public Value5 As String

        Sub New(ByVal DisplayMember As String, ByVal ValueMember1 As String, ByVal ValueMember2 As String, ByVal ValueMember3 As String, ByVal ValueMember4 As String, ByVal ValueMember5 As String)
            Display = DisplayMember
            Value1 = ValueMember1
            Value2 = ValueMember2
            Value3 = ValueMember3
            Value4 = ValueMember4
            Value5 = ValueMember5
        End Sub
        Public Overrides Function ToString() As String
            Return Display
        End Function
    End Class
#End Region
    ''' <summary>
    ''' Signature for handlers told about a failed database call; they receive the exception and the
    ''' operation's name.
    ''' </summary>
    Public Delegate Sub DatabaseOperationFailedEventHandler(ByVal failure As Exception, ByVal operation As String)


#End Region
End Class

''' <summary>
''' this class is to set the controls in a form to its original position
''' with scale it originaly created incase of change the resolution of the app 
''' it require a backup procedure in designer like backup the original with text :
''' obj.ResizeAllControls(Me)
''' backup.FindAllControls(Me)
''' Public backup As EvnolorResizer = New EvnolorResizer
''' </summary>
''' <remarks></remarks>
Public Class EvnolorResizer
    ''' <summary>
    ''' Entries are keyed by control name only. If two controls anywhere in the tree share a name,
    ''' Add throws for the second, the Catch prints the error, and the first recorded control wins.
    ''' A second FindAllControls call on the same instance keeps the first snapshot for the same
    ''' reason.
    ''' </summary>
    Dim ctrlDict As New Dictionary(Of String, ControlInfo)
    ''' <summary>
    ''' Position and size are stored as fractions of the parent, not as percentages: Left 100 in a
    ''' parent 400 wide gives leftOffsetPercent 0.25. The original width, height and font size are
    ''' kept so the font scale can be computed later.
    ''' </summary>
    Private Structure ControlInfo
        Public name As String
        Public parentName As String
        Public leftOffsetPercent As Double
        Public topOffsetPercent As Double
        Public heightPercent As Double
        Public originalHeight As Integer
        Public originalWidth As Integer
        Public widthPercent As Double
        Public originalFontSize As Single
    End Structure
    Sub FindAllControls(ByVal thisCtrl As Control)
        'Sets additional information about the controls
        'so that they can be resized correctly
        For Each ctrl As Control In thisCtrl.Controls
            ' Each control is recorded inside its own Try, so a failure on one control does not
            ' stop the others or the recursion below.
            Try
                If Not IsNothing(ctrl.Parent) Then
                    Dim parentHeight As Integer = ctrl.Parent.Height
                    Dim parentWidth As Integer = ctrl.Parent.Width
                    Dim ci As New ControlInfo
                    ci.name = ctrl.Name
                    ci.parentName = ctrl.Parent.Name
                    ' Integer / Integer in VB yields a Double, so these are true fractions. A
                    ' parent of zero height or width gives Infinity or NaN rather than an
                    ' exception.
                    ci.topOffsetPercent = ctrl.Top / parentHeight
                    ci.leftOffsetPercent = ctrl.Left / parentWidth
                    ci.heightPercent = ctrl.Height / parentHeight
                    ci.widthPercent = ctrl.Width / parentWidth
                    ci.originalFontSize = ctrl.Font.Size
                    ci.originalHeight = ctrl.Height
                    ci.originalWidth = ctrl.Width


                    ctrlDict.Add(ci.name, ci)
                End If
            Catch ex As Exception
                Debug.Print(ex.Message)
            End Try
            'recurse
            If ctrl.Controls.Count > 0 Then FindAllControls(ctrl)
        Next
    End Sub

    ''' <summary>
    ''' Must run after FindAllControls. Controls with no recorded entry keep their current bounds
    ''' and font, but they are still walked and refreshed.
    ''' </summary>
    Sub ResizeAllControls(ByVal thisCtrl As Control)
        'With properties set,resize the controls correctly
        For Each ctrl As Control In thisCtrl.Controls
            Try
                If Not IsNothing(ctrl.Parent) Then
                    Dim parentHeight As Integer = ctrl.Parent.Height
                    Dim parentWidth As Integer = ctrl.Parent.Width

                    'Set some variables in case there
                    'were no additional properties
                    'that were created with Me.FindAllControls()
                    Dim ctrlInfo As New ControlInfo
                    Dim found As Boolean = False

                    Try
                        found = ctrlDict.TryGetValue(ctrl.Name, ctrlInfo)
                    Catch ex As Exception

                    End Try

                    If found Then

                        ' Int floors the scaled value: parent width 800 and widthPercent 0.2567
                        ' give 205.36, which is set as 205. The parent was already resized earlier
                        ' in the walk, so these values use its new size.
                        ctrl.Width = Int(parentWidth * ctrlInfo.widthPercent)
                        ctrl.Height = Int(parentHeight * ctrlInfo.heightPercent)
                        ctrl.Top = Int(parentHeight * ctrlInfo.topOffsetPercent)
                        ctrl.Left = Int(parentWidth * ctrlInfo.leftOffsetPercent)

                        Dim originalfont As Font = ctrl.Font
                        ' The factors compare the new size with the recorded original, and the
                        ' font is built from the recorded size, so repeated resizes do not
                        ' compound. For example, 100x20 grown to 150x30 gives factors 1.5 and 1.5,
                        ' so a 9 pt font becomes 13.5 pt.
                        Dim wFactor As Single = CSng(ctrl.Width / ctrlInfo.originalWidth)
                        Dim hFactor As Single = CSng(ctrl.Height / ctrlInfo.originalHeight)
                        Dim scaleFactor As Single = (wFactor + hFactor) / 2

                        ' A zero original or new size makes the scale Infinity, NaN or zero, and
                        ' the Font constructor rejects such a size. The empty Catch then leaves
                        ' the control with its new bounds and its old font.
                        ctrl.Font = New Font(originalfont.FontFamily, ctrlInfo.originalFontSize * scaleFactor, originalfont.Style)

                    End If
                End If

            Catch ex As Exception

            End Try
            'recure if there are controls within controls 
            If ctrl.Controls.Count > 0 Then ResizeAllControls(ctrl)
            ' Children were resized before this refresh, so they are laid out against this
            ' control's new size. A DevExpress GridControl also has RefreshDataSource called.
            ctrl.Refresh()
            If TypeOf ctrl Is DevExpress.XtraGrid.GridControl Then
                TryCast(ctrl, DevExpress.XtraGrid.GridControl).RefreshDataSource()
            End If
        Next

    End Sub

End Class
