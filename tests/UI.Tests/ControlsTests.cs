/*
 * Tests two input controls: a NumericBox fed keystrokes through a subclass, and the IP address
 * control read back through Text.
 */
using System.Globalization;
using System.Threading;
using System.Windows.Forms;
using JALBERIO.UI.UserControls;
using Xunit;

namespace UI.Tests
{
    public class ControlsTests
    {
        /// <summary>
        /// OnKeyPress is protected, hence the subclass used to reach it.
        /// </summary>
        class TypedNumericBox : NumericBox
        {
            /// <summary>Presses a key as the user would; true when the box takes it.</summary>
            public bool Type(char key)
            {
                KeyPressEventArgs e = new KeyPressEventArgs(key);
                OnKeyPress(e);
                // An accepted printable key is inserted at the caret as the edit box would do,
                // with the caret moved to the end; control keys such as backspace pass without
                // changing the text.
                if (!e.Handled && !char.IsControl(key))
                {
                    this.Text = this.Text.Insert(this.SelectionStart, key.ToString());
                    this.SelectionStart = this.Text.Length;
                }
                return !e.Handled;
            }
        }

        [Fact]
        public void NumericBoxTakesOnlyTheKeysOfANumberAndTypingReplacesNaNText()
        {
            CultureInfo previous = Thread.CurrentThread.CurrentCulture;
            // en-US makes '.' the decimal separator; the finally block restores the thread's
            // culture.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
            try
            {
                TypedNumericBox box = new TypedNumericBox();
                Assert.Equal(new[] { true, true, true, true }, new[] { box.Type('-'), box.Type('1'), box.Type('.'), box.Type('5') });
                Assert.Equal("-1.5", box.Text);
                // 'a' is refused, and so are a second '.' and a second '-' once the text already
                // has them; backspace is let through.
                Assert.Equal(new[] { false, false, false, true }, new[] { box.Type('a'), box.Type('.'), box.Type('-'), box.Type('\b') });

                box.NaNText = "Invalid";
                box.Text = "Invalid";
                Assert.False(box.Type('x'));
                Assert.Equal("Invalid", box.Text);
                Assert.True(box.Type('7'));
                // While the text equals NaNText, an accepted digit replaces it, giving "7" rather
                // than "Invalid7".
                Assert.Equal("7", box.Text);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = previous;
            }
        }

        [Fact]
        public void IPAddressControlRoundTripsTheAddressAndBlanksBadFields()
        {
            JALBERIO.UI.UserControls.IPAddressControl.IPAddressControl ip = new JALBERIO.UI.UserControls.IPAddressControl.IPAddressControl();
            Assert.Equal(string.Empty, ip.Text);

            ip.Text = "192.168.10.254";
            Assert.Equal("192.168.10.254", ip.Text);

            ip.Text = "10.300.x";
            // 300 is out of a field's range and "x" is not a number, so those fields and the
            // missing fourth read back as 0.
            Assert.Equal("10.0.0.0", ip.Text);
        }
    }
}
