/*
 * Window for entering the six-digit trial code, one character per TextBox, with each box wrapped
 * in a Border inside CodePanel. On load it clears the code and every box, then focuses the first
 * box. Keyboard handlers accept only digit input, move focus forward once a box holds a character
 * and move back on Backspace in an empty box. Pasting can go two ways: the Paste command writes
 * straight into the boxes, while the paste button sets the view-model's digit properties.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Welvidex.License.Wizard.Services;
using System.Windows.Input;
using System.Windows.Markup;

namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Interaction logic for TrialVerificationWindow.xaml
    /// </summary>
    public partial class TrialVerificationWindow : LicenseWizardBaseWindow
    {
        public TrialVerificationWindow(LicenseWizardData data) : base(data)
        {
            InitializeComponent();
        }

        public override LicenseWizardBaseWindow Clone()
        {
            return new TrialVerificationWindow(data);
        }

        /// <summary>
        /// Appends the translated form heading after " - " only when it is not blank. When data is
        /// null, strTitle is null and only the base title is returned.
        /// </summary>
        public override string GetTitle()
        {
            string strTitle = data?.TrialValidationData.StrTrialCodeVerificationForm;
            return base.GetTitle() + (!string.IsNullOrWhiteSpace(strTitle) ? " - " + strTitle : string.Empty);
        }
        /// <summary>
        /// Clears both the view-model code and the text of each TextBox the visual-tree search
        /// returns, so a reopened window starts empty. Focus goes to the first box only when
        /// CodePanel's first child is a Border directly wrapping a TextBox.
        /// </summary>
        private void OnWindowLoaded(object sender, RoutedEventArgs e)
        {
            if (this.DataContext is LicenseWizardData data)
            {
                data.TrialValidationData.TrialVerificationCode = string.Empty;
            }
            
            var textBoxes = DependencyObjectExtensions.FindVisualChildren<TextBox>(this).ToList();
            foreach (var textBox in textBoxes)
            {
                textBox.Text = string.Empty;
            }
            if (CodePanel.Children.Count > 0)
            {
                if (CodePanel.Children[0] is Border firstBorder &&
                    firstBorder.Child is TextBox firstTextBox)
                {
                    firstTextBox.Focus();
                }
            }
        }

        /// <summary>
        /// Accepts clipboard text only when it trims to exactly six characters that parse as an
        /// int. For example, " 123456 " becomes "123456", and boxes one to six receive "1" to "6".
        /// The first six TextBoxes in visual-tree order are assumed to be the digit boxes, in
        /// order. Any Paste command is marked handled, even a rejected one, so the default paste
        /// never drops the whole clipboard into the focused box.
        /// </summary>
        private void OnPaste(object sender, ExecutedRoutedEventArgs e)
        {
            if (e.Command == ApplicationCommands.Paste)
            {
                if (Clipboard.ContainsText())
                {
                    string clipboardText = Clipboard.GetText().Trim();

                    if (clipboardText.Length == 6 && int.TryParse(clipboardText, out int _))
                    {
                        var textBoxes = DependencyObjectExtensions.FindVisualChildren<TextBox>(this).ToList();

                        for (int i = 0; i < 6; i++)
                        {
                            // Setting Text fires TextChanged, which moves focus forward after each
                            // box is filled.
                            textBoxes[i].Text = clipboardText[i].ToString();
                        }

                        // Focus ends on the last box found, with the caret placed after its
                        // character.
                        textBoxes.Last().Focus();
                        textBoxes.Last().CaretIndex = textBoxes.Last().Text.Length;
                    }
                }
                e.Handled = true;
            }
        }

        /// <summary>
        /// Uses the same six-character check as the Paste command but writes through the CodeDigit
        /// properties, each of which rebuilds TrialVerificationCode. Text that fails the check, or
        /// a DataContext that is not wizard data, is ignored without any message.
        /// </summary>
        private void OnPaste_Click(object sender, RoutedEventArgs e)
        {
            if (Clipboard.ContainsText())
            {
                string clipboardText = Clipboard.GetText().Trim();

                if (clipboardText.Length == 6 && int.TryParse(clipboardText, out int _))
                {
                    if (DataContext is LicenseWizardData data && data.TrialValidationData != null)
                    {
                        data.TrialValidationData.CodeDigit1 = clipboardText[0].ToString();
                        data.TrialValidationData.CodeDigit2 = clipboardText[1].ToString();
                        data.TrialValidationData.CodeDigit3 = clipboardText[2].ToString();
                        data.TrialValidationData.CodeDigit4 = clipboardText[3].ToString();
                        data.TrialValidationData.CodeDigit5 = clipboardText[4].ToString();
                        data.TrialValidationData.CodeDigit6 = clipboardText[5].ToString();
                    }
                }
            }
        }
        /// <summary>
        /// Only the first character of the incoming text is checked; marking the event handled
        /// stops non-digit input from ever reaching the box.
        /// </summary>
        private void TextBox_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            if (!char.IsDigit(e.Text, 0))
            {
                e.Handled = true;
                return;
            }
        }

        /// <summary>
        /// Backspace in an empty box moves focus to the box before it in the same StackPanel, with
        /// the caret at the end of its text. In a non-empty box, Backspace deletes as usual and
        /// focus stays. The first box, at index 0, has no predecessor, so nothing happens there.
        /// Each step requires the TextBox to sit inside a Border that is a direct child of a
        /// StackPanel.
        /// </summary>
        private void TextBox_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            TextBox textBox = sender as TextBox;

            if (e.Key == Key.Back)
            {
                if (textBox != null && string.IsNullOrEmpty(textBox.Text))
                {
                    var borderParent = textBox.Parent as Border;
                    if (borderParent != null)
                    {
                        var stackPanel = borderParent.Parent as StackPanel;
                        if (stackPanel != null)
                        {
                            var index = stackPanel.Children.IndexOf(borderParent);
                            if (index > 0)
                            {
                                var previousBorder = stackPanel.Children[index - 1] as Border;
                                if (previousBorder != null)
                                {
                                    var previousTextBox = previousBorder.Child as TextBox;
                                    if (previousTextBox != null)
                                    {
                                        previousTextBox.Focus();
                                        previousTextBox.CaretIndex = previousTextBox.Text.Length;
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
        private void TextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            var textBox = sender as TextBox;
            if (textBox == null)
                return;

            // Only a box that now holds exactly one character advances focus; clearing a box
            // leaves focus where it is.
            if(textBox.Text.Length == 1)
            {
                MoveFocusToNext(textBox);
            }
        }
        /// <summary>
        /// Finds the next box by position in the visual-tree list. The last box has no successor,
        /// so focus stays there. A box missing from the list gives an index of -1, which sends
        /// focus to the first box.
        /// </summary>
        private void MoveFocusToNext(TextBox textBox)
        {
            var allTextBoxes = DependencyObjectExtensions.FindVisualChildren<TextBox>(this).ToList();
            int currentIndex = allTextBoxes.IndexOf(textBox);

            if (currentIndex < allTextBoxes.Count - 1)
            {
                allTextBoxes[currentIndex + 1].Focus();
            }
        }
    }
}
