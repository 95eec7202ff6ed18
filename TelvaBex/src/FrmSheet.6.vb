' Builds the numbering store for one sheet. Based on the document-type code in the form's
' DocumentType field, SaveSheetTable creates a SQL Server table whose identity column hands out
' that sheet's numbers, then writes the table's name into the sheet's TblSheet row. Every branch
' follows the same path: it converts DocumentType.Text and SheetID.Text with OBJ.ToDec, builds the
' SQL text by concatenation, runs it through OBJ.SqlCommand and collects the returned text in the
' ERR field. The method reads the SheetID and DocumentType controls and writes ERR. Type 22 is the
' one branch that links the sheet to a shared name instead of creating a table.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPdfViewer
Partial Public Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Creates the numbering table for this sheet's document type, then records the table's name in
    ''' TblSheet.TblNoName. The UPDATE finds the TblSheet row by SheetID, so that row must already
    ''' be saved. SQL Server does not treat an UPDATE that matches no row as an error, so a missing
    ''' row goes unreported. A DocumentType code with no branch below, such as 0 or 23, does nothing
    ''' and shows no message.
    ''' </summary>
    Public Sub SaveSheetTable()
        ' Each ElseIf below converts DocumentType.Text again and compares the result with one
        ' code, so the tests run in order until one matches. For code 26 the text is converted ten
        ' times, once for each test up to and including its own.
        If OBJ.ToDec(DocumentType.Text, Nothing) = 1 Then
            ' Table and key names are the prefix, then "_", then the SheetID number. SheetID 7
            ' gives table TblFatoraPayNo_7 with key PK_TblFatoraPayNo_7. The key name carries the
            ' suffix because SQL Server needs constraint names to be unique within the schema.
            ' IDENTITY(1,1) starts each sheet's count at 1 and steps by 1, apart from every other
            ' sheet. SaveUser is nullable, so a row needs no value but the identity. CREATE TABLE
            ' fails if the table already exists, so a second run for the same SheetID gets error
            ' text here.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)

            ' The UPDATE runs whether or not the CREATE returned error text. &= appends its text
            ' to ERR, so the one check below covers both statements. The name written here must
            ' match the table created above exactly, because TblNoName is the only link between
            ' the sheet and its table.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            ' Any non-blank text from either SqlCommand call counts as failure. Because of Trim,
            ' text that is only whitespace counts as success.
            If ERR.Trim <> "" Then
                ' The Arabic title and text tell the user the record was not saved correctly. The
                ' same message appears whether the CREATE or the UPDATE failed. The SQL text that
                ' came back stays in ERR and is not shown.
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Leaving here skips nothing inside the chain, since no other ElseIf branch could
                ' run anyway. It only matters for code placed after the final End If. Such code
                ' would be skipped after a failure in this branch, but not after a failure in
                ' branch 25, which shows its message and then falls through.
                Exit Sub
            End If


        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 2 Then

            ' Same shape as type 1, with the prefix TblFatoraShraNo_: SheetID 12 gives table
            ' TblFatoraShraNo_12 and key PK_TblFatoraShraNo_12. In every branch the prefix is
            ' written three times: in the table name, in the key name and in the UPDATE. All three
            ' have to change together, or TblNoName will point at a table that was never created.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)
            ' The CREATE above assigns ERR with = and only this line appends to it. Text left in
            ' ERR by an earlier call is therefore thrown away at the start of each branch and
            ' cannot make this save look failed.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            ' A CREATE that fails because the table already exists, followed by an UPDATE that
            ' succeeds, still lands here. TblNoName then names a table that exists, but ERR keeps
            ' the CREATE's text, so the message is shown.
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 3 Then

            ' Type 3 uses the prefix TblFatoraReturnPayNo_, so SheetID 3 gives
            ' TblFatoraReturnPayNo_3 and PK_TblFatoraReturnPayNo_3. Each type has its own prefix,
            ' and the SheetID suffix keeps sheets of the same type apart.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraReturnPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraReturnPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ' The converted SheetID is placed twice in this UPDATE: once inside the quoted table
            ' name and once in the WHERE clause. The table named and the row updated therefore
            ' belong to the same SheetID.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraReturnPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 4 Then

            ' Type 4, prefix TblFatoraReturnShraNo_. Nothing in this method drops a table. If a
            ' sheet's DocumentType is changed and the method runs again, a second table is created
            ' under the new prefix and TblNoName is overwritten with its name, while the first
            ' table stays in place.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraReturnShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraReturnShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)

            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraReturnShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 5 Then

            ' Type 5, prefix TblFatoraTempPayNo_; SheetID 40 gives TblFatoraTempPayNo_40. The
            ' CREATE text starts and ends with line breaks inside the VB string literal. SQL
            ' Server treats them as whitespace, so they do not change the statement.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraTempPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraTempPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)

            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraTempPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 13 Then

            ' Code 13 sits between 5 and 6 in this chain. Order does not matter while every ElseIf
            ' tests a different value. A code that repeats an earlier one would only ever reach
            ' the first branch.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraTempShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraTempShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)

            ' Type 13 writes TblFatoraTempShraNo_ followed by its SheetID, which is the name
            ' created just above. TblNoName stores the full name with its suffix, for example
            ' TblFatoraTempShraNo_40, not the prefix alone.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraTempShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 6 Then

            ' Type 6, prefix TblFatoraFirstNo_. Apart from the prefix, this CREATE is the same as
            ' the one for type 1: a bigint identity column FatoraID as the clustered primary key,
            ' plus a nullable SaveUser.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraFirstNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraFirstNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraFirstNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 7 Then

            ' Type 7, prefix TblFatoraJardNo_. Because the identity column is bigint, a table's
            ' numbers can grow well past the int range before they run out.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraJardNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraJardNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ' Type 7 writes TblFatoraJardNo_ plus SheetID. Type 24 below uses
            ' TblFatoraJardMemoNo_, so sheets of the two types never share a table even though
            ' their prefixes begin alike.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraJardNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 24 Then


            ' Type 24, prefix TblFatoraJardMemoNo_. SQL Server does not reuse identity values, so
            ' numbers taken by failed or rolled-back inserts leave gaps in a sheet's count.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraJardMemoNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraJardMemoNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraJardMemoNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 26 Then


            ' Type 26, prefix TblFatoraRfqNo_. SheetID 9 gives table TblFatoraRfqNo_9 with key
            ' PK_TblFatoraRfqNo_9, and TblNoName becomes 'TblFatoraRfqNo_9'.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraRfqNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraRfqNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraRfqNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            '--------------------------------------------------- Cash Vouchers -->
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 8 Then


            ' Voucher tables name their key column EsalID rather than FatoraID. Code that reads
            ' numbers from these tables has to use the column name for its type.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblEsalQabdNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[EsalID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblEsalQabdNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[EsalID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ' The name written for type 8 carries no column information. TblNoName alone does not
            ' say whether the table keys on EsalID, FatoraID or another column; that follows only
            ' from the document type.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblEsalQabdNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 9 Then


            ' Type 9, prefix TblEsalSarfNo_, with the same EsalID layout as type 8; SheetID 15
            ' gives TblEsalSarfNo_15.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblEsalSarfNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[EsalID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblEsalSarfNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[EsalID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblEsalSarfNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 10 Then


            ' Type 10 uses the FatoraID column again, even though it sits among the voucher types
            ' in the chain. Its prefix is TblFatoraStoreNo_.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraStoreNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraStoreNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraStoreNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 11 Then

            ' Journal-entry tables use QaidMalyID as the identity column, not FatoraID or EsalID.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblQaidMalyNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[QaidMalyID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblQaidMalyNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[QaidMalyID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ' Type 11 writes TblQaidMalyNo_ followed by the SheetID. SheetID 2 gives
            ' 'TblQaidMalyNo_2', which matches the table just created.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblQaidMalyNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 12 Then
            ' Type 12 also keys on EsalID, like the voucher types 8 and 9.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblEsalTahweelNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[EsalID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblEsalTahweelNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[EsalID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]

", False)
            ' Type 12 writes TblEsalTahweelNo_ followed by the SheetID, matching the EsalID table
            ' created above.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblEsalTahweelNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 14 Then
            ' Type 14, prefix TblFatoraEntajNo_, using the FatoraID column. As with type 12, the
            ' CREATE text for types 14 through 18 ends with an extra blank line before the closing
            ' quote, which SQL Server ignores.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraEntajNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraEntajNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]

", False)
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraEntajNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            '------------------------------------------------------> Sarf Manage
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 15 Then
            ' Type 15, prefix TblFatoraSarfNo_. This differs from type 9's TblEsalSarfNo_, so a
            ' type 9 sheet and a type 15 sheet never share a table.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraSarfNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraSarfNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]

", False)
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraSarfNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)

            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            '-------------------------------------------------------------> Estelam
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 16 Then
            ' Type 16, prefix TblFatoraEstelamNo_, using the same FatoraID layout as type 1.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraEstelamNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraEstelamNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]

", False)
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraEstelamNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            '------------------------------------------------------------> Garmetra Pay
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 17 Then
            ' Type 17, prefix TblFatoraGarmetraPayNo_, using the FatoraID column; SheetID 21 gives
            ' TblFatoraGarmetraPayNo_21.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraGarmetraPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraGarmetraPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]

", False)
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraGarmetraPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            '-------------------------------------------------------------> Garmetra Shra
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 18 Then
            ' Type 18, prefix TblFatoraGarmetraShraNo_. It is the last FatoraID type in the chain;
            ' the branches after it use EsalID, no table at all, or FinancialTxnID.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFatoraGarmetraShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FatoraID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFatoraGarmetraShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[FatoraID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]

", False)
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFatoraGarmetraShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 19 Then

            ' The currency tables for types 19 and 20 key on EsalID as well.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblCurrencyEsalShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[EsalID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblCurrencyEsalShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[EsalID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ' Type 19 writes TblCurrencyEsalShraNo_ followed by the SheetID. Types 19 and 20
            ' differ only in the Shra or Pay part of the prefix.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblCurrencyEsalShraNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 20 Then

            ' Type 20, prefix TblCurrencyEsalPayNo_, using the EsalID column like type 19.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblCurrencyEsalPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[EsalID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblCurrencyEsalPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[EsalID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblCurrencyEsalPayNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 21 Then

            ' Type 21 keys on EsalID.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblEsalHajezNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[EsalID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblEsalHajezNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED 
(
	[EsalID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)


            ' Type 21 writes TblEsalHajezNo_ followed by the SheetID, the name of the EsalID table
            ' created above.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblEsalHajezNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 22 Then

            ' Type 22 creates no table. Every sheet of this type points at the one shared
            ' TblKhedmaNo, so its numbers are not kept per sheet as they are for the other types.
            ERR = OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblKhedmaNo' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)


            ' With no CREATE, ERR holds only the UPDATE's text. A second run for the same sheet
            ' therefore succeeds, because it simply writes 'TblKhedmaNo' again. For the other
            ' types, the CREATE fails on a second run.
            If ERR.Trim <> "" Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        ElseIf OBJ.ToDec(DocumentType.Text, Nothing) = 25 Then


            ' Type 25 keys on FinancialTxnID, the only type whose column name differs from both
            ' FatoraID and EsalID.
            ERR = OBJ.SqlCommand("

CREATE TABLE [dbo].[TblFinancialTxnNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "](
	[FinancialTxnID] [bigint] IDENTITY(1,1) NOT NULL,
	[SaveUser] [bigint] NULL,
 CONSTRAINT [PK_TblFinancialTxnNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "] PRIMARY KEY CLUSTERED
(
	[FinancialTxnID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]
", False)

            ' Type 25 writes TblFinancialTxnNo_ followed by the SheetID; SheetID 4 gives
            ' 'TblFinancialTxnNo_4'.
            ERR &= OBJ.SqlCommand("UPDATE TblSheet SET TblNoName='TblFinancialTxnNo_" & OBJ.ToDec(SheetID.Text, Nothing) & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing), False)
            If ERR.Trim <> "" Then
                ' This branch has no Exit Sub because it is the last one. End If leads straight to
                ' End Sub.
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

    End Sub

End Class
