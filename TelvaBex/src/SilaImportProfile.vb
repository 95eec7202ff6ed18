Option Strict On
Option Explicit On

''' <summary>One importable business entity (customer, account, product, invoice...).
''' A profile declares its columns and validation; the framework never hardcodes them.
''' The optional pre-save hooks ship as no-ops here, so every profile overrides only
''' what it actually needs.</summary>
Public MustInherit Class SilaImportProfile

    ''' <summary>Flat machine key: "Master.Customers", "Entry.Invoice-Sale".</summary>
    Public MustOverride ReadOnly Property Key As String

    ''' <summary>Human label used in the entity dropdown.</summary>
    Public MustOverride ReadOnly Property Title As String

    ''' <summary>Licence entry that grants the Excel import.</summary>
    Public Const LicenseTag As String = "ملفات الإكسيل"

    ''' <summary>Marker string a profile returns from Save pre-flight when its
    ''' preview still holds new lookups and the user has not agreed to create
    ''' them. It is a contract code between a profile and the UI, never shown
    ''' to the user.</summary>
    Public Const LookupCreationNotConfirmed As String = "LOOKUP_CREATION_NOT_CONFIRMED"

    ''' <summary>True when the dialog should show its backup option for this profile.</summary>
    Public Overridable ReadOnly Property OffersBackup As Boolean
        Get
            ' Every capability flag defaults to False, so a profile that overrides nothing gets no
            ' backup option, no accepting of errors, no skipping or updating of existing rows, and
            ' no audit trail of its own.
            Return False
        End Get
    End Property

    ''' <summary>True when invalid rows may be skipped instead of blocking the import.</summary>
    Public Overridable ReadOnly Property AllowsAcceptingErrors As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>True when an existing-row decision of "skip" keeps the row out of
    ''' the save request.</summary>
    Public Overridable ReadOnly Property SkipsExistingRows As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>True when "update existing" is supported.</summary>
    Public Overridable ReadOnly Property SupportsUpdatingExisting As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>True when the profile writes its own audit trail inside its own save.</summary>
    Public Overridable ReadOnly Property WritesOwnHistory As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>The declared columns, including ignored ones.</summary>
    Public MustOverride ReadOnly Property Columns As IList(Of VelratoImportColumnDefinition)

    ''' <summary>Declared columns with the ignored ones filtered out.</summary>
    Public Overridable Function VisibleColumns() As IList(Of VelratoImportColumnDefinition)
        Dim result As New List(Of VelratoImportColumnDefinition)
        ' The list is rebuilt on every call. ValidateRow calls this once per row, so a costly
        ' Columns getter is paid once per row too.
        For Each definition In Columns
            If Not definition.Ignored Then
                result.Add(definition)
            End If
        Next
        Return result
    End Function

    ''' <summary>Distinct optional-group names found in the visible columns.</summary>
    Public Function OptionalGroups() As IList(Of String)
        Dim result As New List(Of String)
        For Each definition In VisibleColumns()
            ' A Nothing group becomes "" and is dropped. Trimming makes " Tax" and "Tax" one
            ' group. List.Contains compares ordinally, so "Tax" and "tax" stay two groups. Groups
            ' keep the order of their first visible column.
            Dim groupName = If(definition.OptionalGroup, "").Trim()
            If groupName <> "" AndAlso Not result.Contains(groupName) Then
                result.Add(groupName)
            End If
        Next
        Return result
    End Function

    ''' <summary>Optional template-shape sniffer: given the pasted cells, return
    ''' column-field-name by zero-based index, or Nothing to use the default
    ''' column order.</summary>
    Public Overridable Function SniffColumns(cells As IList(Of String())) As IDictionary(Of Integer, String)
        ' Nothing means the cells are read in the default column order.
        Return Nothing
    End Function

    ''' <summary>Scans the rows and lists the lookup values the save would create.</summary>
    Public MustOverride Function ResolveLookups(rows As IList(Of SilaImportRow), context As VelratoImportHostContext) As SilaImportLookupPreview

    ''' <summary>Saves the (filtered, resolved) rows.</summary>
    Public MustOverride Function SaveAsync(request As SilaImportSaveRequest) As Task(Of SilaImportSaveResult)

    ''' <summary>Optional batch hook for cross-row checks. Default: does nothing.</summary>
    Public Overridable Sub ValidateBatch(rows As IList(Of SilaImportRow), context As VelratoImportHostContext)
    End Sub

    ''' <summary>Optional per-row hook. The default flags required-but-empty cells
    ''' and cells that fail to parse as their column type, and stores the parsed
    ''' values on the row; types without a parser skip the parse test.</summary>
    Public Overridable Sub ValidateRow(row As SilaImportRow, context As VelratoImportHostContext)
        ' Only visible columns are checked, so an ignored column never raises an error, even when
        ' it is marked Required.
        For Each definition In VisibleColumns()
            Dim cell = row.GetText(definition.FieldName)
            ' In VB a Nothing string equals "", so a missing cell is treated the same as an empty
            ' one.
            If cell = "" Then
                ' An empty optional cell gets neither an error nor a Parsed entry.
                If definition.Required Then
                    row.AddError(definition.FieldName, definition.Caption & " مطلوب.")
                End If
            Else
                ' Types not listed here get no parse test and no Parsed entry, so their values
                ' must be read with GetText.
                Select Case definition.ColumnType
                    Case SilaImportColumnType.Decimal
                        Dim parsed As Decimal
                        If VelratoImportValueParser.TryParseDecimal(cell, parsed) Then
                            row.Parsed(definition.FieldName) = parsed
                        Else
                            row.AddError(definition.FieldName, definition.Caption & ": رقم غير صالح.")
                        End If
                    Case SilaImportColumnType.Integer
                        ' Integer columns store a Long in Parsed, so readers must unbox it as
                        ' Long, not Integer.
                        Dim parsed As Long
                        If VelratoImportValueParser.TryParseInteger(cell, parsed) Then
                            row.Parsed(definition.FieldName) = parsed
                        Else
                            row.AddError(definition.FieldName, definition.Caption & ": رقم صحيح غير صالح.")
                        End If
                    Case SilaImportColumnType.Date
                        Dim parsed As Date
                        ' The context may be Nothing here, and then "" is passed as the preferred
                        ' date format.
                        If VelratoImportValueParser.TryParseDate(cell, If(context Is Nothing, "", context.PreferredDateFormat), parsed) Then
                            row.Parsed(definition.FieldName) = parsed
                        Else
                            row.AddError(definition.FieldName, definition.Caption & ": تاريخ غير صالح (يوم/شهر/سنة).")
                        End If
                    Case SilaImportColumnType.YesNo
                        Dim parsed As Boolean
                        If VelratoImportValueParser.TryParseYesNo(cell, parsed) Then
                            row.Parsed(definition.FieldName) = parsed
                        Else
                            row.AddError(definition.FieldName, definition.Caption & ": اكتب نعم أو لا.")
                        End If
                End Select
            End If
        Next
    End Sub

    ''' <summary>Shared pre-flight every Save must start with: nothing to save, or a
    ''' preview with new lookups that was never confirmed by the user.</summary>
    Protected Shared Function RequirePreviewConfirmation(request As SilaImportSaveRequest) As SilaImportSaveResult
        ' Only a Nothing request or a Nothing Rows fails here. An empty Rows list passes this
        ' check.
        If request Is Nothing OrElse request.Rows Is Nothing Then
            Return SilaImportSaveResult.Fail("لا توجد بيانات للحفظ.")
        End If
        ' A Nothing preview, or a preview with no new values, needs no confirmation.
        If request.Preview IsNot Nothing AndAlso request.Preview.NewValues.Count > 0 AndAlso
           Not request.CreateMissingLookupsConfirmed Then
            ' The UI recognises this case by comparing Message with the constant, so the code must
            ' be returned as is and never translated.
            Return SilaImportSaveResult.Fail(LookupCreationNotConfirmed)
        End If
        ' Nothing means the save may go on. A save returns any non-Nothing result as is.
        Return Nothing
    End Function

End Class
