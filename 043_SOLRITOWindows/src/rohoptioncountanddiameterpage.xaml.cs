/*
 * Page backed by a RohOptionCountAndDiameterViewModel whose editable combo boxes are filtered
 * toward non-negative decimal input. OnPreviewTextInput sees each typed character before the
 * combo's inner text box does. It swaps a '.' or ',' that is not the culture's separator using
 * decimalSeparators, prefixes "0" when a separator would lead the number, and sets e.Handled from
 * a parse of the text. OnLostFocus refills an emptied combo with its first item.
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
    public partial class RohOptionCountAndDiameterPage : InputPageBase
    {
        /// <summary>
        /// Maps each separator to the other one, so a typed '.' is inserted as "," and a typed ','
        /// as ".".
        /// </summary>
        private Dictionary<char, string> decimalSeparators = new Dictionary<char, string>();
        public RohOptionCountAndDiameterPage() : base(new RohOptionCountAndDiameterViewModel())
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
            
            // The combo's own template text box supplies the caret and selection, which are read
            // and moved below.
            TextBox textBox = (TextBox)comboBox.Template.FindName("PART_EditableTextBox", comboBox);

            //处理小数点
            if (e.Text[0] == '.' || e.Text[0] == ',')
            {
                //处理自动保留小数点后两位
                decimal temp = new decimal();
                // With a currency separator of ',', a typed '.' lands here and is swapped, so an
                // empty box becomes "0,".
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

                        // Puts the caret after the "0" and separator just written.
                        textBox.SelectionStart = 2;
                    }
                    else if (Decimal.TryParse(comboBox.Text + decimalSeparators[e.Text[0]], out temp))
                    {
                        // The parse test above appends the separator at the end, but the insertion
                        // goes at the caret.
                        int caret = textBox.SelectionStart;
                        comboBox.Text = comboBox.Text.Insert(caret, decimalSeparators[e.Text[0]]);
                        textBox.SelectionStart = caret + 1;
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
                if (comboBox.Text.Length == 0 || textBox.SelectedText == comboBox.Text)
                {
                    return;
                }
            }

            Int32 originalInt = 0;
            // The Int32 result feeds only the sign check below, since the next line sets e.Handled
            // again.
            e.Handled = e.Text.Length == 0 || !Int32.TryParse( comboBox.Text + e.Text[0].ToString(), out originalInt);

            Decimal originalDecimal = new decimal();
            // The candidate is the current text with the character appended at the end, not at the
            // caret; a failed parse blocks the character.
            e.Handled = e.Text.Length == 0 || !Decimal.TryParse(comboBox.Text + e.Text[0].ToString(), out originalDecimal);

            // Decimal.TryParse accepts a trailing minus, so "12" plus '-' parses as -12 and is
            // blocked here.
            if (originalDecimal < 0 || originalInt < 0)
            {
                e.Handled = true;
                return;
            }
        }

        private void OnLostFocus(object sender, RoutedEventArgs e)
        {
            ComboBox comboBox = sender as ComboBox;
            // A combo emptied by the user gets its first list item back when it loses focus.
            if (comboBox.Text.Length == 0 && comboBox.Items.Count > 0)
            {
                comboBox.SelectedIndex = 0;
            }
        }
    }
}
