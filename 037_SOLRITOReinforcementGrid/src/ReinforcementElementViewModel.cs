using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml;
using SOLRITO.Contracts;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// The model of an element's dialog: it edits a copy of the element, and Apply puts the copy
    /// in the element's place in the dialog's grid options, or adds it there when the element is
    /// new.
    /// </summary>
    public abstract class ReinforcementElementViewModel<T> : INotifyPropertyChanged where T : class, IReinforcementGridElementOptions
    {
        private T _loaded;
        private T _options;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>The grid options of the reinforcement dialog that Apply writes into.</summary>
        public IReinforcementGridOptions CurrentOptions { get; set; }

        /// <summary>The copy of the element that the dialog edits.</summary>
        public T Options
        {
            get { return _options; }
            private set
            {
                _options = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Options"));
            }
        }

        public List<double> Diameters
        {
            get { return ReinforcementGridValues.Diameter; }
        }

        public List<double> Directions
        {
            get { return ReinforcementGridValues.Direction; }
        }

        public List<string> MeshTypes
        {
            get { return ReinforcementGridValues.MeshTypes; }
        }

        /// <summary>Copies the element through its XML values.</summary>
        public void LoadOptions(T options)
        {
            _loaded = options;
            XmlDocument document = new XmlDocument();
            document.LoadXml("<Element>" + options.GetXMLValues() + "</Element>");
            T copy = (T)Activator.CreateInstance(options.GetType());
            copy.SetXMLValues(document.DocumentElement);
            Options = copy;
        }

        public void Apply()
        {
            int index = CurrentOptions.ElementOptions.IndexOf(_loaded);
            if (index < 0)
                CurrentOptions.ElementOptions.Add(_options);
            else
                CurrentOptions.ElementOptions[index] = _options;
        }
    }

    public class BasicGridViewModel : ReinforcementElementViewModel<IReinforcementGridBasicGridOptions>
    {
    }

    public class ReinforcementMeshViewModel : ReinforcementElementViewModel<IReinforcementGridMeshOptions>
    {
    }

    public class SingleStaveViewModel : ReinforcementElementViewModel<IReinforcementGridSingleStaveOptions>
    {
    }
}
