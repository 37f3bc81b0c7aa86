' Stand-in for the DevExpress grid and editors (DevExpress.XtraGrid, DevExpress.XtraEditors), which
' no package registry serves: only the types and members that Frm_Backup_Dinamico uses. The grid
' shows the rows of its DataSource through the main view's visible columns, in the view's sort
' order; the progress bar shows Position from 0 to 100. The appearance, look and option settings
' only style the real controls: they are kept here and not drawn.
Imports DevExpress.Data
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.Data

    ''' <summary>
    ''' ColumnSortOrder in DevExpress also has a None member, which this stub lacks.
    ''' </summary>
    Public Enum ColumnSortOrder
        Ascending
        Descending
    End Enum

End Namespace

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True]
        [False]
    End Enum

    Public Enum FormatType
        None
        DateTime
    End Enum

    Public Class FormatInfo
        Public FormatString As String
        Public FormatType As FormatType
    End Class

    Public Class AppearanceOptions
        Public UseBackColor, UseBorderColor, UseForeColor, UseFont As Boolean
    End Class

    Public Class AppearanceObject
        Public BackColor, BackColor2, BorderColor, ForeColor As Color
        Public GradientMode As Drawing2D.LinearGradientMode
        Public Font As Font
        Public ReadOnly Options As New AppearanceOptions
    End Class

End Namespace

Namespace DevExpress.LookAndFeel

    Public Enum LookAndFeelStyle
        UltraFlat
    End Enum

    Public Class UserLookAndFeel
        Public Style As LookAndFeelStyle
        Public UseDefaultLookAndFeel, UseWindowsXPTheme As Boolean
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        Simple
        HotFlat
    End Enum

    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Enum ProgressViewStyle
        Broken
    End Enum

    Public Class EditorButton
        ''' <summary>
        ''' The button kind is ignored here, while DevExpress sets the new button's Kind from it.
        ''' </summary>
        Public Sub New(ByVal Tipo As ButtonPredefines)
        End Sub
    End Class

    Public Class ImageComboBoxItem
        ''' <summary>
        ''' All three arguments are dropped here, while DevExpress keeps them as the item's
        ''' Description, Value and ImageIndex.
        ''' </summary>
        Public Sub New(ByVal Descricao As String, ByVal Valor As Object, ByVal Imagem As Integer)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    Public Class RepositoryItem
        Implements ISupportInitialize

        Public Name As String

        ''' <summary>
        ''' BeginInit and EndInit do nothing here, while in DevExpress they hold back updates until
        ''' initialization ends.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemImageComboBox
        Inherits RepositoryItem

        Public AutoHeight As Boolean
        Public ReadOnly Buttons As New List(Of EditorButton)
        Public ReadOnly Items As New List(Of Object)
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Public AccessibleName As String
        Public ReadOnly Appearance As New AppearanceObject
        Public BorderStyle As BorderStyles
        Public StartColor, EndColor As Color
        Public ReadOnly LookAndFeel As New UserLookAndFeel
        Public ProgressViewStyle As ProgressViewStyle
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Class ProgressBarControl
        Inherits ProgressBar

        Public ReadOnly Properties As New RepositoryItemProgressBar

        ' A position past the ends shows an empty or a full bar.
        Public Property Position As Integer
            Get
                Return Value
            End Get
            Set(ByVal Posicao As Integer)
                Value = Math.Max(Minimum, Math.Min(Maximum, Posicao))
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return Position
            End Get
            Set(ByVal Valor As Object)
                Position = Valor
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    Public Class OptionsColumn
        Public AllowEdit, [ReadOnly], AllowIncrementalSearch, AllowMove As Boolean
        Public AllowSort As DefaultBoolean
    End Class

    Public Class OptionsColumnFilter
        Public AllowFilter As Boolean
    End Class

    Public Class GridColumn
        Public Caption, FieldName, Name As String
        Public ReadOnly DisplayFormat As New FormatInfo
        Public ReadOnly OptionsColumn As New OptionsColumn
        Public ReadOnly OptionsFilter As New OptionsColumnFilter
        Public Visible As Boolean
        Public VisibleIndex, Width As Integer
    End Class

    Public Class GridColumnSortInfo
        Public ReadOnly Column As GridColumn
        Public ReadOnly SortOrder As ColumnSortOrder

        Public Sub New(ByVal Column As GridColumn, ByVal SortOrder As ColumnSortOrder)
            Me.Column = Column
            Me.SortOrder = SortOrder
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    Public Class BaseView
        Implements ISupportInitialize

        Public Name As String
        Public GridControl As GridControl

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Enum GroupFooterShowMode
        Hidden
    End Enum

    Public Class GridViewAppearances
        Public ReadOnly ColumnFilterButton, ColumnFilterButtonActive, Empty, EvenRow, FilterCloseButton,
            FilterPanel, FixedLine, FocusedCell, FocusedRow, FooterPanel, GroupButton, GroupFooter, GroupPanel,
            GroupRow, HeaderPanel, HideSelectionRow, HorzLine, OddRow, Preview, Row, RowSeparator, SelectedRow,
            VertLine As New AppearanceObject
    End Class

    Public Class GridOptionsBehavior
        Public AllowIncrementalSearch As Boolean
    End Class

    Public Class GridOptionsMenu
        Public EnableGroupPanelMenu As Boolean
    End Class

    Public Class GridOptionsNavigation
        Public UseTabKey As Boolean
    End Class

    Public Class GridOptionsPrint
        Public PrintDetails, PrintFilterInfo, PrintPreview As Boolean
    End Class

    Public Class GridOptionsView
        Public EnableAppearanceEvenRow, EnableAppearanceOddRow, ShowGroupPanel, ShowHorzLines, ShowIndicator As Boolean
    End Class

    Public Class GridView
        Inherits BaseView

        Public ReadOnly Appearance As New GridViewAppearances
        Public BorderStyle As BorderStyles
        Public ReadOnly Columns As New List(Of GridColumn)
        Public CustomizationFormBounds As Rectangle
        Public GroupFooterShowMode As GroupFooterShowMode
        Public GroupPanelText, PaintStyleName As String
        Public GroupRowHeight As Integer
        Public ReadOnly OptionsBehavior As New GridOptionsBehavior
        Public ReadOnly OptionsMenu As New GridOptionsMenu
        Public ReadOnly OptionsNavigation As New GridOptionsNavigation
        Public ReadOnly OptionsPrint As New GridOptionsPrint
        Public ReadOnly OptionsView As New GridOptionsView
        Public ReadOnly SortInfo As New List(Of GridColumnSortInfo)
    End Class

End Namespace

Namespace DevExpress.XtraGrid

    Public Class ControlNavigator
        Public Name As String
    End Class

    Public Class GridControl
        Inherits DataGridView

        Public ReadOnly EmbeddedNavigator As New ControlNavigator
        Public ReadOnly LookAndFeel As New UserLookAndFeel
        Public MainView As BaseView
        Public ReadOnly RepositoryItems As New List(Of RepositoryItem)
        Public ReadOnly ViewCollection As New List(Of BaseView)
        Private Tabela As DataTable

        Public Sub New()
            AutoGenerateColumns = False
            AllowUserToAddRows = False
            RowHeadersVisible = False
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            Me.ReadOnly = True
        End Sub

        ' The table's rows through the main view's visible columns, in VisibleIndex order, their widths
        ' shared out as the columns' Width say, and in the view's sort order. The view of the table follows it as rows are added.
        Public Shadows Property DataSource As Object
            Get
                Return Tabela
            End Get
            Set(ByVal Fonte As Object)
                ' Only a DataTable is accepted here, and any other source throws on this
                ' assignment, while DevExpress also binds lists and other sources. Columns and
                ' sort order are read only at this point, so later changes to the view's Columns
                ' or SortInfo show nothing until DataSource is set again. DevExpress follows such
                ' changes.
                Tabela = Fonte
                ' MainView must be a GridView here or this cast throws.
                Dim Vista As GridView = MainView
                Columns.Clear()
                For Each Coluna As GridColumn In Vista.Columns.Where(Function(C) C.Visible).OrderBy(Function(C) C.VisibleIndex)
                    Dim Celulas As New DataGridViewTextBoxColumn With {.HeaderText = Coluna.Caption, .DataPropertyName = Coluna.FieldName, .FillWeight = Coluna.Width}
                    If Coluna.DisplayFormat.FormatType = FormatType.DateTime Then Celulas.DefaultCellStyle.Format = Coluna.DisplayFormat.FormatString
                    Columns.Add(Celulas)
                Next
                Dim Ordem As String = String.Join(", ", Vista.SortInfo.Select(Function(S) "[" & S.Column.FieldName & "]" & If(S.SortOrder = ColumnSortOrder.Descending, " DESC", "")))
                MyBase.DataSource = New DataView(Tabela, "", Ordem, DataViewRowState.CurrentRows)
            End Set
        End Property
    End Class

End Namespace
