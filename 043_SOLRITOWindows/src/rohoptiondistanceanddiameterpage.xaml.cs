/*
 * Page backed by a RohOptionDistanceAndDiameterViewModel that screens characters typed into its
 * editable combo boxes. OnPreviewTextInput writes a typed '.' or ',' as a separator, swapped when
 * it is not the culture's and led by "0" at the start of the number. It then rejects the character
 * if the text with it appended fails to parse or is negative. OnLostFocus refills an emptied
 * combo.
 */
using ASFrame.Extensions;
using SOLRITO.ViewModel;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace SOLRITO.Windows
{
    /// <summary>
    /// RohOptionDistanceAndDiameterPage.xaml 的交互逻辑
    /// </summary>
    public partial class RohOptionDistanceAndDiameterPage : InputPageBase
    {
        /// <summary>
        /// Lookup from a typed separator to its opposite, read only for the two keys added in the
        /// constructor.
        /// </summary>
        private Dictionary<char, string> decimalSeparators = new Dictionary<char, string>();
        public RohOptionDistanceAndDiameterPage() : base(new RohOptionDistanceAndDiameterViewModel())
        {
            InitializeComponent();
            DoUpdate();

            decimalSeparators.Add('.', ",");
            decimalSeparators.Add(',', ".");
        }
        
        private void OnPreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            ComboBox comboBox = sender as ComboBox;

            if (comboBox == null)
            {
                return;
            }
            
            // PART_EditableTextBox is the text part of an editable ComboBox template; its caret
            // and selection steer the edits.
            TextBox textBox = (TextBox)comboBox.Template.FindName("PART_EditableTextBox", comboBox);

            //处理小数点
            if (e.Text[0] == '.' || e.Text[0] == ',')
            {
                //处理自动保留小数点后两位
                decimal temp = new decimal();
                // The key differs from the culture's currency separator: with '.' as that
                // separator and the caret after "3", typing ',' tests "3." and inserts "." at the
                // caret.
                if (Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator != e.Text[0].ToString())
                {
                    //ComboBox为空，直接输入小数点；或者文本被选中，直接输入小数点【处理直接输入小数点的情况】
                    if (comboBox.Text.Length == 0 || textBox.SelectedText == comboBox.Text ||
                        (textBox.SelectionStart == 0 && Decimal.TryParse(comboBox.Text.Insert(textBox.SelectionStart, "0" + decimalSeparators[e.Text[0]]), out temp)))
                    {
                        if (textBox.SelectedText == comboBox.Text)
                        {
                            comboBox.Text = "0" + decimalSeparators[e.Text[0]];
                        }
                        else
                        {
                            comboBox.Text = comboBox.Text.Insert(0, "0" + decimalSeparators[e.Text[0]]);
                        }

                        // Caret 2 sits just past the inserted "0" and separator, so "5" with the
                        // caret at 0 becomes "0,5" with the caret before '5'.
                        textBox.SelectionStart = 2;
                    }
                    else if (Decimal.TryParse(comboBox.Text + decimalSeparators[e.Text[0]], out temp))
                    {
                        int caretIndex = textBox.SelectionStart;
                        comboBox.Text = comboBox.Text.Insert(caretIndex, decimalSeparators[e.Text[0]]);
                        textBox.SelectionStart = caretIndex + 1;
                    }

                    e.Handled = true;
                }
                else
                {
                    //解决ComboBox选中文字后，再输入小数点的问题
                    //解决直接输入小数点的问题
                    if (comboBox.Text.Length == 0 || textBox.SelectedText == comboBox.Text ||
                        (textBox.SelectionStart == 0 && Decimal.TryParse(comboBox.Text.Insert(textBox.SelectionStart, "0" + e.Text[0].ToString()), out temp)))
                    {
                        if (textBox.SelectedText == comboBox.Text)
                        {
                            comboBox.Text = "0" + e.Text[0].ToString();
                        }
                        else
                        {
                            comboBox.Text = comboBox.Text.Insert(0, "0" + e.Text[0].ToString());
                        }

                        textBox.SelectionStart = 2;
                        e.Handled = true;
                    }
                }
            }

            //处理负数
            if (e.Text[0] == '-')
            {
                // A minus typed into an empty or fully selected box returns before any parse
                // check, so it is let through.
                if (comboBox.Text.Length == 0 || textBox.SelectedText == comboBox.Text)
                {
                    return;
                }

            }

            Int32 originalInt = 0;
            e.Handled = e.Text.Length == 0 || !Int32.TryParse( comboBox.Text + e.Text[0].ToString(), out originalInt);

            Decimal originalDecimal = new decimal();
            // This assignment decides e.Handled: the character is kept only if the current text
            // followed by it parses as a decimal, wherever the caret is.
            e.Handled = e.Text.Length == 0 || !Decimal.TryParse(comboBox.Text + e.Text[0].ToString(), out originalDecimal);

            // Decimal.TryParse allows a trailing sign, so "7" plus '-' parses to -7 and is
            // rejected here.
            if (originalDecimal < 0 || originalInt < 0)
            {
                e.Handled = true;
                return;
            }
        }

        private void OnLostFocus(object sender, RoutedEventArgs e)
        {
            ComboBox comboBox = sender as ComboBox;
            // Selects the first list item when focus leaves an empty combo that has items.
            if (comboBox.Text.Length == 0 && comboBox.Items.Count > 0)
            {
                comboBox.SelectedIndex = 0;
            }
        }
    }
}
