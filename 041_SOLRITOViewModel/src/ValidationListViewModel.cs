using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Text.RegularExpressions;
using SOLRITO.Contracts;
using SOLRITO.ViewModel.Ressource;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// ViewModel für die ValidierungsListe der X-Seite.
    /// </summary>
    public class ValidationListViewModel : ViewModelBase, IValidationServiceMessageListener
    {
        #region Felder

        /// <summary>
        /// Private Field für Liste mit Validierungsbeobachtern
        /// </summary>
        private ObservableCollection<IValidationDisplayMessage> m_itemList = new ObservableCollection<IValidationDisplayMessage>();

        #endregion

        #region Konstruktoren

        /// <summary>
        /// Initializes a new instance of the <see cref="ValidationListViewModel"/> class.
        /// </summary>
        public ValidationListViewModel()
        {
            // Registers this instance as a listener so OnMessageChanged rebuilds the list whenever
            // the service messages change.
            ValidationService.Attach(this);
        }

        #endregion

        #region Eigenschaften

        #region Überschriften

        /// <summary>
        /// Ruft die Überschrift der Eigenschaft ab.
        /// </summary>
        public string Property_Header
        {
            get
            {
                return ValidationRessource.Property;
            }
        }
        /// <summary>
        /// Ruft die Überschrift der Beschreibung ab.
        /// </summary>
        public string Description_Header
        {
            get
            {
                return ValidationRessource.Description;
            }
        }
        /// <summary>
        /// Ruft die Überschrift der Abhängigkeit der Eigenschaft ab.
        /// </summary>
        public string DepencyProperty_Header
        {
            get
            {
                return ValidationRessource.DepencyProperty;
            }
        }

        #endregion

        #region Einträge

        /// <summary>
        /// Ruft einen Eintrag ab.
        /// </summary>
        public ObservableCollection<IValidationDisplayMessage> Items_Value
        {
            get
            {
                return this.m_itemList;
            }

            // The setter ignores assignments so the bound collection instance is never replaced.
            set
            {

            }
        }
        #endregion

        #endregion

        #region ViewModelBase Members

        /// <summary>
        /// Callback-Methode: Wird aufgerufen, falls sich eine Eigenschaft des Modells geändert hat.
        /// </summary>
        /// <param name="sender">Absender des Events</param>
        /// <param name="e">Eigenschaftenargumente</param>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {

        }

        #endregion

        #region Methoden

        #region IValidationServiceMessageListener Members

        /// <summary>
        /// Wird aufgerufen, falls sich Nachrichten geändert haben.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="args"></param>
        public void OnMessageChanged(object sender, EventArgs args)
        {
            this.m_itemList.Clear();
            // Iterates over a copy so the loop is not affected if the service changes its message
            // list meanwhile.
            foreach (var item in new List<IValidationMessage>(ValidationService.Messages))
            {
                this.m_itemList.Add(new ValidationDisplayMessage(item, this.VarNameService));
            }
            // The collection already raises its own change events; this also signals listeners
            // bound to the property itself.
            OnPropertyChanged("Items_Value");
        }

        /// <summary>
        /// Wird aufgerufen, falls auf eine Validierungsnachricht doppelgeklickt wird und der Focus für die Quelle erhöht werden soll.
        /// </summary>
        /// <param name="sender">Absender</param>
        /// <param name="message">Nachricht, auf die doppelgeklickt wurde.</param>
        public void OnMessageDoubleClicked(object sender, IValidationDisplayMessage message)
        {
            // The message's property wrapper is passed on as a plain name so the service can move
            // the focus to the source field.
            ValidationService.OnFocusChanged(ref sender, message.PropertyName.PropertyName);
        }

        #endregion

        #region ViewModelBase Members
        /// <summary>
        /// Refreshes the language.
        /// </summary>
        public override void RefreshLanguage()
        {
            // Refreshing the service re-sends the messages, which rebuilds the translated list
            // through OnMessageChanged.
            this.ValidationService.refresh();
        }

        #endregion

        #endregion

        #region Nested Classes

        /// <summary>
        /// Anzeigevalidierungsnachricht für die ValidationList.
        /// </summary>
        protected class ValidationDisplayMessage : IValidationDisplayMessage
        {
            #region Felder

            /// <summary>
            /// Private Field für die zu überprüfende Eigenschaft
            /// </summary>
            private IVarNameWrapper m_depencyProperty;
            /// <summary>
            /// Private Field für die Eigenschaft, die durch die zu überprüfende Eigenschaft verändert wird.
            /// </summary>
            private IVarNameWrapper m_propertyName;
            /// <summary>
            /// Private Field für das Bild Uri der Validierungsart-Quelle.
            /// </summary>
            private Uri m_source;
            /// <summary>
            /// Privates Feld für den Text der Nachricht.
            /// </summary>
            private string m_text;

            #endregion

            #region Konstruktoren

            /// <summary>
            /// Initialisiert eine neue Instanz der <see cref="ValidationDisplayMessage"/> Klasse.
            /// </summary>
            /// <param name="message">Validierungsnachricht des ValidationService</param>
            /// <param name="varNameService">Der VarnamenService</param>
            public ValidationDisplayMessage(IValidationMessage message, IVarNameService varNameService)
            {
                this.m_text = string.Empty;
                this.m_propertyName = varNameService[message.PropertyName];
                this.m_depencyProperty = varNameService[message.DepencyProperty];
                this.m_source = getImageSource(message.Type);
                // The text is translated last; the type image is resolved before it, so an unknown
                // type throws before any parsing.
                this.m_text = parseString(message.Text, varNameService);
            }

            #endregion

            #region Methoden
            /// <summary>
            /// Gibt die Image Uri anhand der Validierungsart zurück.
            /// </summary>
            /// <param name="type">Validierungsart der Validierungsnachricht.</param>
            /// <returns>Die Uri des Images.</returns>
            protected Uri getImageSource(EValidationType type)
            {
                switch (type)
                {
                    case EValidationType.Error:
                        return new Uri("pack://application:,,,/HDB.Windows;component/Images/Validation/error.bmp");
                    case EValidationType.Note:
                        return new Uri("pack://application:,,,/HDB.Windows;component/Images/Validation/note.bmp");
                    case EValidationType.Warning:
                        return new Uri("pack://application:,,,/HDB.Windows;component/Images/Validation/alert.bmp");
                    default:
                        // Only Error, Note and Warning have images; any other type stops
                        // construction of the message.
                        throw new ArgumentException("Falscher Typ", "type");
                }
            }

            protected string parseString(string str, IVarNameService varNameService)
            {
                var result = str;
                // A trailing period is stripped only from the tokens, not from the returned text,
                // so "see fyk." can still match the token "fyk".
                if (str.EndsWith(".")) str = str.Remove(str.LastIndexOf('.'));
                // Splitting on spaces, brackets and commas isolates variable names such as in
                // "(fyk, r)"; empty tokens from adjacent separators are skipped.
                var strA = str.Split(new[]{' ', '(', ')', ','});
                for (int i = 0; i < strA.Length; i++)
                {
                    if (string.IsNullOrEmpty(strA[i])) continue;
                    var item = varNameService[strA[i]];
                    if (item == null) continue;
                    // Only whole tokens delimited like the split above are swapped, not parts of
                    // longer words containing the token.
                    var replacement = item.ToString();
                    result = Regex.Replace(result, "(?<=^|[ (),])" + Regex.Escape(strA[i]) + "(?=[ (),]|\\.?$)", m => replacement);
                }
                return result;
            }

            #endregion

            #region IValidationDisplayMessage Members

            /// <summary>
            /// Ruft die Eigenschaftsabhängigkeit ab.
            /// </summary>
            public IVarNameWrapper DepencyProperty
            {
                get
                {
                    return this.m_depencyProperty;
                }
            }

            /// <summary>
            /// Ruft die Eigenschaft ab.
            /// </summary>
            public IVarNameWrapper PropertyName
            {
                get
                {
                    return this.m_propertyName;
                }
            }

            /// <summary>
            /// Ruft Image Source ab.
            /// </summary>
            public Uri Source
            {
                get
                {
                    return this.m_source;
                }
            }

            /// <summary>
            /// Ruft Text ab.
            /// </summary>
            public string Text
            {
                get
                {
                    return this.m_text;
                }
            }

            #endregion
        }

        #endregion
    }
}
