' Builds one grid row for a trend, with a cell for each eDgvTrendsColumns value, shaped by the
' device's TrendsConfig. With a shared sample period, the mode and period cells are locked text.
' Otherwise the mode is a combo for enum-typed items, and the period is a numeric up-down bounded
' by the config limits. Start and stop conditions become link cells when supported. SetTrendMode
' later swaps the period cell between numeric and "---" text using the limits and default stored
' by Build, so Build must run first.
Imports JALBERIO.FX.Trends
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Devices
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Utilities
Imports System.Windows.Forms

''' <summary>
''' Grid row showing the settings of one trend.
''' </summary>
Public Class TrendGridRow
    Inherits DataGridViewRow

    ''' <summary>
    ''' Shown when a trend has no condition, or when an enum condition's value matches no state.
    ''' </summary>
    Public Const NO_CONDITION As String = "(none)"
    ''' <summary>
    ''' Placeholder in the period column while the mode is on change.
    ''' </summary>
    Public Const SP_NULL_VALUE As String = "---"

    ''' <summary>
    ''' Copied from the config in Build so SetTrendMode can rebuild the period cell later.
    ''' </summary>
    Private _maxSPValue As Integer
    Private _minSPValue As Integer
    Private _defSPValue As Integer

    Public Sub Build(ByVal trend As Trend, ByVal trendsConfig As TrendsConfig, ByVal trendUoM As String)
        ' The array length equals the number of eDgvTrendsColumns values, and indices 0 to 7 each
        ' get a cell below.
        Dim Cell(System.Enum.GetValues(GetType(eDgvTrendsColumns)).Length - 1) As DataGridViewCell
        Dim bShardSP As Boolean
        Dim bConditionsSupported As Boolean
        Dim bNoEnumTrendMode As Boolean

        With trendsConfig
            bShardSP = .SharedSamplePeriod
            bConditionsSupported = .ConditionsSupported
            _maxSPValue = .MaxSPeriodValue
            _minSPValue = .MinSPeriodValue
            _defSPValue = .DefaultSPeriodValue
        End With

        Cell(0) = New DataGridViewImageTextBoxCell
        Cell(3) = New DataGridViewTextBoxCell
        Cell(1) = New DataGridViewTextBoxCell
        Cell(2) = New DataGridViewTextBoxCell

        ' With a shared sample period, mode and period are plain text and are locked at the end.
        If bShardSP Then
            Cell(4) = New DataGridViewTextBoxCell
            Cell(5) = New DataGridViewTextBoxCell

        Else
            Cell(5) = New DataGridViewNumericUpDownCell
            CType(Cell(5), DataGridViewNumericUpDownCell).Maximum = _maxSPValue
            CType(Cell(5), DataGridViewNumericUpDownCell).Minimum = _minSPValue

            ' Only enum-typed items offer a choice of mode. Other types get a text cell that is
            ' greyed out at the end.
            If TypeOf trend.TrendedItem.Type Is EnumType Then
                Cell(4) = New DataGridViewComboBoxCell
                CType(Cell(4), DataGridViewComboBoxCell).Items.AddRange(New String() {EnumStringConverter.EnumToString(eTrendMode.Periodic_Sample), EnumStringConverter.EnumToString(eTrendMode.On_Change)})
            Else
                Cell(4) = New DataGridViewTextBoxCell
                bNoEnumTrendMode = True
            End If
        End If

        If bConditionsSupported Then
            Cell(6) = New DataGridViewLinkCell
            Cell(7) = New DataGridViewLinkCell

            Cell(6).ToolTipText = "Right click to set, edit or reset condition"
            Cell(7).ToolTipText = "Right click to set, edit or reset condition"
        Else
            Cell(6) = New DataGridViewTextBoxCell
            Cell(7) = New DataGridViewTextBoxCell

            Cell(6).ToolTipText = "Condition not supported for this device"
            Cell(7).ToolTipText = "Condition not supported for this device"
        End If

        ' Cells join the row before their values are set, because SetTrendMode below reaches the
        ' period cell through Cells(5).
        Cells.AddRange(Cell)

        With trend
            Cell(0).Value = .TrendedItem.CompleteName
            CType(Cell(0), DataGridViewImageTextBoxCell).SetImage(TrendsPlugInResManager.GetBaseItemIcon(.TrendedItem))

            Cell(3).Value = .DisplayName
            ' The tooltip shows the maximum length, and MaxInputLength enforces the same limit
            ' while typing.
            Cell(3).ToolTipText = "Allowed characters: " & trendsConfig.MaxUserNameLength
            CType(Cell(3), DataGridViewTextBoxCell).MaxInputLength = trendsConfig.MaxUserNameLength

            Cell(1).Value = .TrendedItem.Type.ToString
            Cell(2).Value = trendUoM

            Cell(4).Value = EnumStringConverter.EnumToString(.Mode)

            Cell(5).Value = .SamplePeriod
            ' The tooltip joins the config minimum and maximum with the Chr(247) character.
            Cell(5).ToolTipText = "Valid range: " & _minSPValue & Chr(247) & _maxSPValue

            ' With a per-trend period, on-change mode at once replaces the numeric cell with the
            ' "---" text cell. Periodic mode keeps the numeric cell and the trend's period.
            If bShardSP = False Then SetTrendMode(.Mode)

            Dim ConditionValue As String = _GetConditionValue(.StartCondition)
            Cell(6).Value = ConditionValue
            ' The Tag holds the condition only when it is shown, so a Tag of Nothing means no
            ' usable condition.
            If ConditionValue <> NO_CONDITION Then Cell(6).Tag = .StartCondition

            ConditionValue = _GetConditionValue(.StopCondition)
            Cell(7).Value = _GetConditionValue(.StopCondition)
            If ConditionValue <> NO_CONDITION Then Cell(7).Tag = .StopCondition
        End With

        ' Item name, type and unit are for display only.
        TrendCellStyle.SetStyle(eDgvCellStyle.eDisable, Cell(0), Cell(1), Cell(2))
        If bConditionsSupported = False Then
            TrendCellStyle.SetStyle(eDgvCellStyle.eDisable, Cell(6), Cell(7))
        End If

        ' Under a shared period, the period cell is read-only rather than disabled, so it keeps
        ' its normal background.
        If bShardSP Then
            TrendCellStyle.SetStyle(eDgvCellStyle.eDisable, Cell(4))
            TrendCellStyle.SetStyle(eDgvCellStyle.eReadOnly, Cell(5))
        Else
            If bNoEnumTrendMode Then
                TrendCellStyle.SetStyle(eDgvCellStyle.eDisable, Cell(4))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a real change. Periodic mode with a non-numeric cell builds a fresh numeric
    ''' cell set to the config default, not any earlier value. On-change mode with a numeric cell
    ''' drops the number for "---". Any other combination leaves the cell alone.
    ''' </summary>
    Public Sub SetTrendMode(ByVal mode As JALBERIO.Common.Trends.eTrendMode)
        If mode = eTrendMode.Periodic_Sample AndAlso TypeOf Cells(5) Is DataGridViewNumericUpDownCell = False Then
            ' The cell is replaced by remove and insert (Mono's cell collection inserts on an indexed set).
            Cells.RemoveAt(5)
            Cells.Insert(5, New DataGridViewNumericUpDownCell)
            Cells(5).Value = _defSPValue

            CType(Cells(5), DataGridViewNumericUpDownCell).Maximum = _maxSPValue
            CType(Cells(5), DataGridViewNumericUpDownCell).Minimum = _minSPValue

            Cells(5).ToolTipText = "Valid range: " & _minSPValue & Chr(247) & _maxSPValue

            TrendCellStyle.SetStyle(eDgvCellStyle.eNormal, Cells(5))

        ElseIf mode = eTrendMode.On_Change AndAlso TypeOf Cells(5) Is DataGridViewNumericUpDownCell Then
            Cells.RemoveAt(5)
            Cells.Insert(5, New DataGridViewTextBoxCell)
            Cells(5).Value = SP_NULL_VALUE

            Cells(5).ToolTipText = "Sample period is disabled in log value change mode"

            TrendCellStyle.SetStyle(eDgvCellStyle.eDisable, Cells(5))
        End If
    End Sub

    ''' <summary>
    ''' LinkedItem must be an Item, and its TypeOverride an EnumType or Nothing. With an enum
    ''' override, the condition is shown only if its byte value equals one of the enum's states. For
    ''' example, states 0 and 1 with a condition value of 2 give "(none)".
    ''' </summary>
    Private Function _GetConditionValue(ByVal condition As TriggerCondition) As String
        If condition Is Nothing Then Return NO_CONDITION

        Dim overrideType As EnumType = CType(CType(condition.LinkedItem, Item).TypeOverride, EnumType)
        If overrideType Is Nothing = False Then
            Dim enumState As State
            For Each enumState In overrideType.States
                If enumState.Value = condition.ValueAsByte Then Return condition.ToString()
            Next
            Return NO_CONDITION
        Else
            Return condition.ToString()
        End If
    End Function

End Class
