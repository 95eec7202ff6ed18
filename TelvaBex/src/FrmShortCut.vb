' Declares the designer-maintained part of a DevExpress XtraForm made of one XtraTabControl, four
' XtraTabPage fields and many SimpleButton fields. Each control is a Friend WithEvents field, so
' Handles clauses in any part of this partial class can bind to it. Partial merges this
' declaration with any other Partial Class FrmShortCut in the same assembly, and all of them share
' every field here. Next to the controls the class keeps one HttpClient, a constant tag text, a
' ten-second refresh constant and two ShortcutInvoiceContext fields, and each of these starts at
' its type's default value until another member assigns it.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmShortCut
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to whatever object the field holds at the time.
    ''' Assigning another control moves those handlers to it, and assigning Nothing detaches them.
    ''' Handlers attached with AddHandler do not move on assignment. Friend makes these controls
    ''' reachable from any code in the assembly.
    ''' </summary>
    Friend WithEvents TabControl1 As DevExpress.XtraTab.XtraTabControl
    ''' <summary>
    ''' An XtraTabControl displays only its selected XtraTabPage. Controls on the other pages still
    ''' exist and keep their state while hidden, so switching pages neither recreates nor resets any
    ''' button.
    ''' </summary>
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    ''' <summary>
    ''' The designer keeps each control's Name equal to its field name. Renaming a field here also
    ''' changes Name, so any string tied to the old name stops matching.
    ''' </summary>
    Friend WithEvents SimpleButton17 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' The order of these declarations has no effect on where a button appears or which page holds
    ''' it. In Windows Forms, position and parent come from property assignments and Controls
    ''' collections, not from the order of fields.
    ''' </summary>
    Friend WithEvents SimpleButton18 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton19 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton20 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' Suffixes in this first group do not ascend: 17 to 20 come first, then 13 to 16. Code that
    ''' walks buttons by numbered name cannot assume that field order matches number order.
    ''' </summary>
    Friend WithEvents SimpleButton13 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton14 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton15 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton16 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton9 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton10 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' Two runs interleave here: 9 and 10, then 5, 11, 6, 12, 7 and 8. Neighbouring fields in this
    ''' list need not have neighbouring numbers.
    ''' </summary>
    Friend WithEvents SimpleButton5 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton11 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton6 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton12 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton7 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton8 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' The first group ends with 4, 3, 2 and 1 in descending order, so SimpleButton1 is the last
    ''' field before XtraTabPage2, not the first.
    ''' </summary>
    Friend WithEvents SimpleButton4 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' After XtraTabPage2 the numbering becomes a single ascending run, SimpleButton21 to
    ''' SimpleButton40, unlike the mixed group above.
    ''' </summary>
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents SimpleButton21 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton22 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton23 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton24 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton25 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton26 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton27 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton28 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton29 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton30 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton31 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton32 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton33 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton34 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton35 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton36 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton37 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton38 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton39 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton40 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' After XtraTabPage3 comes another contiguous ascending run, SimpleButton41 to SimpleButton60,
    ''' which continues the count from the previous run without a gap.
    ''' </summary>
    Friend WithEvents XtraTabPage3 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents SimpleButton41 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton42 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton43 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton44 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton45 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton46 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton47 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton48 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton49 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton50 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton51 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton52 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton53 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton54 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton55 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton56 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton57 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton58 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton59 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton60 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' XtraTabPage4 is followed by the widest spread of names, from SimpleButton61 up to
    ''' SimpleButton720. Declaration order alone does not make any of them children of this page.
    ''' </summary>
    Friend WithEvents XtraTabPage4 As DevExpress.XtraTab.XtraTabPage
    ''' <summary>
    ''' SimpleButton61 to SimpleButton65 continue the ascending count for five fields before the
    ''' numbering jumps.
    ''' </summary>
    Friend WithEvents SimpleButton61 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton62 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton63 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton64 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton65 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' The suffix jumps from 65 to 547 here, and no field between those numbers is declared in this
    ''' block. A name-based lookup over this list therefore cannot step through the numbers one at a
    ''' time.
    ''' </summary>
    Friend WithEvents SimpleButton547 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton548 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton549 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton550 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton551 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton552 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton553 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton554 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton555 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton556 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton557 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton558 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton559 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton560 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton561 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton562 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton563 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton564 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton565 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton566 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton567 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton568 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton569 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton570 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' From here the suffixes run downward in blocks of six: 576 to 571, 582 to 577, and so on up
    ''' to 612 to 607. Within each block the highest number comes first, while the blocks themselves
    ''' rise by six.
    ''' </summary>
    Friend WithEvents SimpleButton576 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton575 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton574 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton573 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton572 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton571 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton582 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton581 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton580 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton579 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton578 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton577 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton588 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton587 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton586 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton585 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton584 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton583 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton594 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton593 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton592 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton591 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton590 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton589 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton600 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton599 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton598 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton597 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton596 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton595 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton606 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton605 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton604 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton603 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton602 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton601 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton612 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton611 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton610 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton609 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton608 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton607 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' This block holds five fields, 618 down to 614, instead of six. It is followed by 686 and 685
    ''' rather than by the next block of six.
    ''' </summary>
    Friend WithEvents SimpleButton618 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton617 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton616 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton615 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton614 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' SimpleButton686 and SimpleButton685 form a pair between the block ending at 614 and the
    ''' block of six that starts at 696.
    ''' </summary>
    Friend WithEvents SimpleButton686 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton685 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton696 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton695 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton694 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton693 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton692 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton691 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton702 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton701 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton700 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton699 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton698 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton697 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton708 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton707 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton706 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton705 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton704 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton703 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton714 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton713 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton712 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton711 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton710 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton709 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' The last block runs from 720 down to 715, so SimpleButton720 carries the highest suffix here
    ''' and SimpleButton715 is the final control field.
    ''' </summary>
    Friend WithEvents SimpleButton720 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton719 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton718 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton717 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton716 As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' With WithEvents, a Handles clause that names this field binds once the field is assigned. If
    ''' no code ever assigns the field, it stays Nothing and its Handles clauses never run.
    ''' </summary>
    Friend WithEvents SimpleButton715 As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' A single HttpClient is meant to be reused across requests, because creating one per request
    ''' can run out of sockets. Calling Dispose cancels requests still in flight. An Await started
    ''' on the UI thread resumes on the UI thread. A request that hits Timeout fails with
    ''' TaskCanceledException rather than returning a response. The field is not ReadOnly, so code
    ''' holding the old instance keeps using it after a reassignment.
    ''' </summary>
    Private client As System.Net.Http.HttpClient

    ''' <summary>
    ''' Under the default Option Compare Binary, an = comparison against this constant is
    ''' case-sensitive, so a different casing does not match. A Const value is copied into each
    ''' place that uses it when compiling.
    ''' </summary>
    Private Const ShortcutLoadedTag As String = "ItemsLoadOK"
    ''' <summary>
    ''' Read as seconds, this is a tenth of HttpClient's default Timeout of 100 seconds. One stalled
    ''' request left at that default can therefore span ten refresh periods, so a refresh may still
    ''' be pending when the next one falls due.
    ''' </summary>
    Private Const HomeAssistantRefreshSeconds As Integer = 10

    ''' <summary>
    ''' Starts at ShortcutInvoiceContext's default value, which is Nothing if that type is a class,
    ''' so readers must handle the unassigned case. UI handlers resume on the UI thread after an
    ''' Await, so they do not run at the same time as each other. Another handler can still replace
    ''' this field between a read taken before an Await and the code that runs after it.
    ''' </summary>
    Private _lastShortcutContext As ShortcutInvoiceContext
    ''' <summary>
    ''' This is a separate field from _lastShortcutContext, so the two can hold different contexts
    ''' or the same one. If ShortcutInvoiceContext is a class, copying one field into the other
    ''' shares a single object, and a change made through either field shows through both.
    ''' </summary>
    Private _processingShortcutContext As ShortcutInvoiceContext

End Class
