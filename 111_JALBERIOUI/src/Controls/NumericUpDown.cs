namespace JALBERIO.UI.Controls
{
    /// <summary>
    /// Mono's NumericUpDown leaves ChangingText set when UpdateEditText writes the text the box already shows (its
    /// first 0, or a typed value just taken), and then takes the next text typed for its own: Value kept the old
    /// number, so a number typed over it was lost. ChangingText is cleared, as .NET's NumericUpDown leaves it.
    /// </summary>
    public class NumericUpDown : System.Windows.Forms.NumericUpDown
    {
        protected override void UpdateEditText()
        {
            base.UpdateEditText();
            ChangingText = false;
        }
    }
}
