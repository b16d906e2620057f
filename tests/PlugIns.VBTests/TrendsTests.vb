Imports JALBERIO.FX.UI.Trends
Imports Xunit

''' <summary>
''' The trends plug-in's combo box of points and states (005 ImageComboBox), set as its condition dialog sets it.
''' </summary>
Public Class TrendsTests

    <Fact()>
    Public Sub NothingSetAsTheSelectedItemClearsTheSelection()
        Using states As New ImageComboBox()
            For Each name As String In {"HVAC_AUTO", "HVAC_HEAT", "HVAC_COOL"}
                states.Items.Add(New ImageComboBoxItem(New JALBERIO.Common.Types.State(name, states.Items.Count), Nothing))
            Next
            states.SelectedIndex = 0
            states.SelectedItem = Nothing
            Assert.Equal(-1, states.SelectedIndex)
        End Using
    End Sub

End Class
