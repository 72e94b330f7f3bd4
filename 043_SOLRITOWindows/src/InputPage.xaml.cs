/*
 * Handles two commands of an input page whose view model is an InputViewModel. The first starts
 * the calculation service. The second applies the position held by the view controller's model to
 * the structure data, adding it or replacing an existing element. The create-positions option
 * decides which matching rule applies. The structure root is fetched once in the constructor and
 * reused by the apply handler, and both CanExecute handlers always enable their command.
 */
using System;
using System.Windows.Input;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Windows.Properties;
using System.Windows;
using SOLRITO.ViewModel;
using SellaVia.Data;
using ASFrame.Extensions;

namespace SOLRITO.Windows
{
    public partial class InputPage
    {
        private StructureData mData;

        public InputPage()
            : base(new InputViewModel())
        {
            InitializeComponent();

            // The root is cached here, and the Apply handler later reads CurrentComponent and
            // SelectedElement from it, so the data element service must already be registered when
            // the page is built.
            this.mData = ApplicationServices.getSingletonService<IDataElementService>().Root;
        }

        private void CommandBinding_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        private void CommandBinding_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The service is cast with 'as', so a missing or differently typed service leaves cal
            // null and the command does nothing.
            var cal = ApplicationServices.GetInstance().GetService(typeof(ICalculationService))
                          as ICalculationService;
            if (cal == null) { return; }
            cal.Start();
        }

        private void CommandBinding_CanExecute_Apply(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        private void CommandBinding_Executed_Apply(object sender, ExecutedRoutedEventArgs e)
        {
            // The edited position is taken from the view controller's model; the same controller
            // is fetched again below as ViewController to perform the add or replace.
            var pos
                    = ((IViewController)ApplicationServices.GetInstance().GetService(typeof(IViewController))).Model
                      as HDBPosition;

            // mySame is the element in the current component matching pos's Position, or null if
            // none; only the OK/default branch uses it.
            var mySame = mData.CurrentComponentContains(((DataElement)pos).Position);

            var mScontroller = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as ViewController;

            var createMode = ApplicationServices.GetInstance().GetService<IOptionsService>().CreatePositions.Value;

            switch (createMode)
            {
                // Any mode other than NEW falls through to this branch.
                case ECreatePositionsWith.OK:
                default:
                    {
                        // With a match, the user is asked: Yes replaces the existing element with
                        // pos, No leaves the data unchanged; without a match pos is appended.
                        if (mySame != null)
                        {
                            if (MessageBox.Show(Properties.Resources.WouldYouLikeToOverrideTheExistingPosition, Properties.Resources.Information,
                                    MessageBoxButton.YesNo, MessageBoxImage.Asterisk) == MessageBoxResult.Yes)
                            {
                                mScontroller.ReplaceDataElement(mySame, pos);
                            }
                        }
                        else
                        {
                            mScontroller.Add(pos);
                        }
                    }
                    break;
                case ECreatePositionsWith.NEW:
                    {
                        // Only a selected StructurePosition is replaced in this mode; with any
                        // other selection pos is added as a new element.
                        if (mData.SelectedElement is StructurePosition)
                        {
                            var hasSameName = false;
                            // Looks for another element (not the selected one) with pos's Text.
                            // Only the first clash prompts: any answer but No stops the scan and
                            // the replace still happens, while No sets hasSameName and cancels it.
                            // Example: selecting P1 and applying text P2 while another P2 exists
                            // asks once; Yes renames and replaces P1.
                            foreach (StructureElement se in mData.CurrentComponent.List)
                            {
                                if (((DataElement)se).Text == pos.Text && !se.Equals(mData.SelectedElement))
                                {
                                    if (MessageBox.Show(Properties.Resources.PositionWithSameNameAlreadyExists, Properties.Resources.Information,
                                                MessageBoxButton.YesNo, MessageBoxImage.Question) != MessageBoxResult.No)
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        hasSameName = true;
                                        break;
                                    }
                                }
                            }
                            if (!hasSameName)
                            {
                                ((DataElement)(mData.SelectedElement as StructureElement)).Text = pos.Text;
                                mScontroller.ReplaceDataElement(mData.SelectedElement as StructureElement, pos);
                            }
                        }
                        else
                        {
                            mScontroller.Add(pos);
                        }
                    }
                    break;
            }
        }
    }
}
