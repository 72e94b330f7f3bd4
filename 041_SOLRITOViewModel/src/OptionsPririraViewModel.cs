/*
 * Presents the option settings stored in Position.Pririra as WPF bindings. Each choice list is a
 * CollectionViewSource built in the constructor, and each value property reads and writes the
 * model directly. Visibility properties are worked out from the slab type, the girder direction
 * and the two joint flags. ModelPropertyChanged re-raises whichever bindings depend on a changed
 * model path. The upper-loop list is filtered by a girder height derived from the slab
 * thicknesses, and the surface-roughness list is filtered by plusService.Enabled; each is
 * refreshed when its input changes.
 */
namespace SOLRITO.ViewModel
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows.Data;

    using ASFrame.Windows.ViewModels;
    using Pririra.Contracts;
    using SOLRITO.Contracts;
    using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
    using SOLRITO.Project;
    using SOLRITO.ViewModel.Ressource;
    using SellaVia.Measurement;
    using SellaVia.Math;
    using System.Windows.Controls;
    using System.Windows;
    using SOLRITO.Results;



    /// <summary>
    /// PririraのOption：ViewModel
    /// </summary>
    public class OptionsPririraViewModel : ViewModelBase
    {
        /// <summary>
        /// Each of these seven sources backs one drop-down list. They are created before the
        /// design-mode return, so every *_View getter has a view to return even in the designer.
        /// </summary>
        private CollectionViewSource m_DirectionView;
        private CollectionViewSource m_DirectionOfLoadView;
        private CollectionViewSource m_UpperLoopView;
        private CollectionViewSource m_SurfaceRoughnessView;
        private CollectionViewSource m_JointHorizontalAlignmentView;
        private CollectionViewSource m_JointVerticalAlignmentView;
        private CollectionViewSource m_ArrangementStrategyView;

        /// <summary>
        /// Slab h minus Co minus Cu, in millimetres, which UpperLoopViewFilter reads to decide
        /// whether loops above 4 are offered. The constructor stores the raw difference, while
        /// RefreshUpperLoopList passes it through MathPlus.RoundUp with -1.
        /// </summary>
        private double latticeGirderHeigh;

        /// <summary>
        /// Stays null in design mode, or when the service locator returns nothing that implements
        /// IPlusService.
        /// </summary>
        private IPlusService plusService;

        /// <summary>
        /// Initializes a new instance of the <see cref="OptionsPririraViewModel"/> class.
        /// </summary>
        public OptionsPririraViewModel ()
        {
            m_DirectionView = new CollectionViewSource ();
            m_DirectionOfLoadView = new CollectionViewSource ();
            m_UpperLoopView = new CollectionViewSource ();
            m_SurfaceRoughnessView = new CollectionViewSource ();
            m_JointHorizontalAlignmentView = new CollectionViewSource ();
            m_JointVerticalAlignmentView = new CollectionViewSource ();
            m_ArrangementStrategyView = new CollectionViewSource ();

            // In design mode the lists get no Source and no service subscription is made, so the
            // designer never reads Position.
            if ( IsDesignMode )
            {
                return;
            }

            //サービスにイベントを登録する
            plusService = ApplicationServices.GetInstance ().GetService ( typeof (IPlusService) ) as IPlusService;

            if ( plusService != null )
            {
                // Only IsUnlock and IsActive are forwarded here, and PlusServicePropertyChanged
                // filters on the same two names again. Reacting to another service property needs
                // both places changed.
                plusService.PropertyChanged += ( s, e ) =>
                {
                    switch ( e.PropertyName )
                    {
                        case nameof ( plusService.IsUnlock ):
                        case nameof ( plusService.IsActive ):
                            PlusServicePropertyChanged ( s, e );
                            break;
                    }
                };
            }

            m_DirectionView.Source = new List<ELatticeGirderDirection>
            {
                ELatticeGirderDirection.Parallel,
                ELatticeGirderDirection.Perpendicular
            };

            m_DirectionOfLoadView.Source = new List<EDirectionOfLoad>
            {
                EDirectionOfLoad.UpwardLoad,
                EDirectionOfLoad.DownwardLoad
            };

            // The choices are whole centimetres, matching the rounding in UpperLoop_Value. Values
            // 2 to 4 always pass the filter; 5 and 6 pass only for girders taller than 199 mm.
            m_UpperLoopView.Source = new List<int>
            {
                2,
                3,
                4,
                5,
                6
            };

            m_SurfaceRoughnessView.Source = new List<ESurfaceRoughness>
            {
                ESurfaceRoughness.Rough,
                ESurfaceRoughness.Smooth,
                ESurfaceRoughness.Medium,
                ESurfaceRoughness.Plus
            };
            // Rough and Plus are hidden unless plusService.Enabled is true, while Smooth and
            // Medium always show.
            m_SurfaceRoughnessView.View.Filter = SurfaceRoughnessViewFilter;

            m_JointHorizontalAlignmentView.Source = new List<EJointHorizontalAlignment>
            {
                EJointHorizontalAlignment.Center,
                EJointHorizontalAlignment.Left,
                EJointHorizontalAlignment.Right
            };

            m_JointVerticalAlignmentView.Source = new List<EJointVerticalAlignment>
            {
                EJointVerticalAlignment.Center,
                EJointVerticalAlignment.Bottom,
                EJointVerticalAlignment.Top
            };

            // Computed before UpperLoopViewFilter is attached on the next assignment, because the
            // filter reads this field. Example: h 250, Co 20 and Cu 25 mm give 205, which is above
            // 199, so 5 and 6 are listed.
            latticeGirderHeigh = Position.Geometry.Slab.h.get_Value ( Linear.mm ) - Position.Geometry.Slab.Co.get_Value ( Linear.mm ) - Position.Geometry.Slab.Cu.get_Value ( Linear.mm );

            m_UpperLoopView.View.Filter = UpperLoopViewFilter;

            m_ArrangementStrategyView.Source = new List<EArrangementStrategy>
            {
                EArrangementStrategy.ByArrangementRule,
                EArrangementStrategy.LocalPrioritized
            };
        }

        #region Option Pririra

        /// <summary>
        /// ヘッダー：Options FDB II
        /// </summary>
        public string Options_Header => $"{GeneralRessource.Options} FDB II";

        /// <summary>
        /// ヘッダー：Direction of FDB II
        /// </summary>
        public string Direction_Description => GeneralRessource.DirectionOfFDBII;

        /// <summary>
        /// 一覧表示：配列の方向
        /// </summary>
        public ICollectionView Direction_View => m_DirectionView.View;

        /// <summary>
        /// 値：配列の方向
        /// </summary>
        public ELatticeGirderDirection Direction_Value
        {
            // Like every *_Value property here, this passes straight through to Position.Pririra
            // with no cached copy. The combo box therefore shows whatever the model currently
            // holds.
            get => Position.Pririra.DirectionOfFDB;
            set => Position.Pririra.DirectionOfFDB = value;
        }

        /// <summary>
        /// ヘッダー：ジョイントをFDBに平行にする
        /// </summary>
        public string JointParallel_Description => GeneralRessource.JointToFDBII;

        /// <summary>
        /// 値：ジョイントをFDBに平行にする
        /// </summary>
        public bool JointParallel_IsChecked
        {
            get => Position.Pririra.JointParallelToFDB;
            set => Position.Pririra.JointParallelToFDB = value;
        }

        /// <summary>
        /// ヘッダー：ジョイントをFDBに垂直にする
        /// </summary>
        public string JointPerpendicular_Description => GeneralRessource.JointPerpendicularToFDBII;

        /// <summary>
        /// 値：ジョイントをFDBに垂直にする
        /// </summary>
        public bool JointPerpendicular_IsChecked
        {
            get => Position.Pririra.JointPerpendicularToFDB;
            set => Position.Pririra.JointPerpendicularToFDB = value;
        }

        /// <summary>
        /// ヘッダー：ジョイントの水平方向の位置
        /// </summary>
        public string JointHorizontalAlignment_Description => GeneralRessource.JointHorizontalAlignment;

        /// <summary>
        /// 一覧表示：ジョイントの水平方向の位置
        /// </summary>
        public ICollectionView JointHorizontalAlignment_View => m_JointHorizontalAlignmentView.View;

        /// <summary>
        /// 値：ジョイントの水平方向の位置
        /// </summary>
        public EJointHorizontalAlignment JointHorizontalAlignment_Value
        {
            get => Position.Pririra.JointHorizontalAlignment;
            set => Position.Pririra.JointHorizontalAlignment = value;
        }

        /// <summary>
        /// 表示：ジョイントの水平方向の位置
        /// </summary>
        public Visibility JointHorizontalAlignment_Visibility
        {
            // Example: with girders Perpendicular and JointParallelToFDB true, the second group is
            // false. The whole condition then fails and the row is Visible, whatever the slab
            // type.
            get
            {
                // The horizontal joint alignment shows in only two cases: a prefabricated slab with
                // parallel girders and perpendicular joints, or perpendicular girders with
                // parallel joints.
                if
                (
                    ( Position.Geometry.Slab.SlabType != EnumDictionary.SlabTyp.PrefabricatedSlab || Position.Pririra.DirectionOfFDB != ELatticeGirderDirection.Parallel || Position.Pririra.JointPerpendicularToFDB == false )
                    &&
                    ( Position.Pririra.DirectionOfFDB != ELatticeGirderDirection.Perpendicular || Position.Pririra.JointParallelToFDB == false)
                )
                {
                    return Visibility.Collapsed;
                }    
                else
                {
                    return Visibility.Visible;
                }
            }
        }

        /// <summary>
        /// ヘッダー：ジョイントの垂直方向の位置
        /// </summary>
        public string JointVerticalAlignment_Description => GeneralRessource.JointVerticalAlignment;

        /// <summary>
        /// 一覧表示：ジョイントの垂直方向の位置
        /// </summary>
        public ICollectionView JointVerticalAlignment_View => m_JointVerticalAlignmentView.View;

        /// <summary>
        /// 値：ジョイントの垂直方向の位置
        /// </summary>
        public EJointVerticalAlignment JointVerticalAlignment_Value
        {
            get => Position.Pririra.JointVerticalAlignment;
            set => Position.Pririra.JointVerticalAlignment = value;
        }

        /// <summary>
        /// 表示：ジョイントの垂直方向の位置
        /// </summary>
        public Visibility JointVerticalAlignment_Visibility
        {
            // Example: a prefabricated slab with Parallel girders and JointParallelToFDB true
            // makes the first group false, so the row is Visible. The same flags hide the
            // horizontal row unless JointPerpendicularToFDB is also true.
            get
            {
                // This mirrors the horizontal rule with the joint flags swapped: a prefabricated slab
                // with parallel girders and parallel joints, or perpendicular girders with
                // perpendicular joints.
                if
                (
                    ( Position.Geometry.Slab.SlabType != EnumDictionary.SlabTyp.PrefabricatedSlab || Position.Pririra.DirectionOfFDB != ELatticeGirderDirection.Parallel || Position.Pririra.JointParallelToFDB == false )
                    &&
                    ( Position.Pririra.DirectionOfFDB != ELatticeGirderDirection.Perpendicular || Position.Pririra.JointPerpendicularToFDB == false )
                )
                {
                    return Visibility.Collapsed;
                }
                else
                {
                    return Visibility.Visible;
                }
            }
        }

        /// <summary>
        /// ヘッダー：Arrangement of FDB II
        /// </summary>
        public string ArrangementStrategy_Description => GeneralRessource.ArrangementOfFDBII;

        /// <summary>
        /// 一覧表示：配列戦略
        /// </summary>
        public ICollectionView ArrangementStrategy_View => m_ArrangementStrategyView.View;

        /// <summary>
        /// 値：配列戦略
        /// </summary>
        public EArrangementStrategy ArrangementStrategy_Value
        {
            get => Position.Pririra.ArrangementStrategy;
            set => Position.Pririra.ArrangementStrategy = value;
        }

        /// <summary>
        /// ヘッダー：Direction of load
        /// </summary>
        public string DirectionOfLoad_Description => GeneralRessource.DirectionOfLoad;

        /// <summary>
        /// 一覧表示：荷重の方向
        /// </summary>
        public ICollectionView DirectionOfLoad_View => m_DirectionOfLoadView.View;

        /// <summary>
        /// 値：荷重の方向
        /// </summary>
        public EDirectionOfLoad DirectionOfLoad_Value
        {
            get => Position.Pririra.DirectionOfLoad;
            set => Position.Pririra.DirectionOfLoad = value;
        }

        /// <summary>
        /// ヘッダー：Upper Loop of diagonal
        /// </summary>
        public string UpperLoop_Description => GeneralRessource.UpperLoopOfDiagonals + " [cm]";

        /// <summary>
        /// 一覧表示：上部の輪の対角線の長さ
        /// </summary>
        public ICollectionView UpperLoop_View => m_UpperLoopView.View;

        /// <summary>
        /// 値：上部の輪の対角線の長さ
        /// </summary>
        public int UpperLoop_Value
        {
            // The stored length is read in centimetres and rounded to a whole number, so it
            // matches an entry of the int list. Math.Round uses banker's rounding here, so 4.6
            // gives 5 and 4.5 gives 4.
            get => (int)Math.Round ( Position.Pririra.UpperLoopOfDiagonals.get_Value ( Linear.cm ), 0);
            // Writes the whole-centimetre choice back as a length. The setter raises no
            // notification itself, so RefreshUpperLoopList raises UpperLoop_Value after assigning
            // it.
            set => Position.Pririra.UpperLoopOfDiagonals.set_Value ( Linear.cm, (double)value );
        }

        /// <summary>
        /// ヘッダー：Verification of shear at the interface
        /// </summary>
        public string VerificationOfShear_Description => GeneralRessource.VerificationOfShearAtTheInterface;

        /// <summary>
        /// 値：界面でのせん断の検証
        /// </summary>
        public bool VerificationOfShear_IsChecked
        {
            get => Position.Pririra.VerificationOfShear;
            set => Position.Pririra.VerificationOfShear = value;
        }

        /// <summary>
        /// 表示：界面でのせん断の検証
        /// </summary>
        public Visibility VerificationOfShear_Visibility
        {
            get
            {
                // The interface shear check is only offered for prefabricated slabs.
                if (Position.Geometry.Slab.SlabType != EnumDictionary.SlabTyp.PrefabricatedSlab)
                {
                    return Visibility.Collapsed;
                }
                else
                {
                    return Visibility.Visible;
                }
            }
        }

        /// <summary>
        /// ヘッダー：Surface Roughness
        /// </summary>
        public string SurfaceRoughness_Description => GeneralRessource.SurfaceRoughness;

        /// <summary>
        /// 一覧表示：Surface Roughness
        /// </summary>
        public ICollectionView SurfaceRoughness_View => m_SurfaceRoughnessView.View;

        /// <summary>
        /// 値：Surface Roughness
        /// </summary>
        public ESurfaceRoughness SurfaceRoughness_Value
        {
            get => Position.Pririra.SurfaceRoughness;
            set => Position.Pririra.SurfaceRoughness = value;
        }

        #endregion Option Pririra

        /// <summary>
        /// 選択用
        /// </summary>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The cases are string paths sent by the model, not property names of this class, so a
            // case only reacts when the model sends exactly that text.
            switch ( e.PropertyName )
            {
                case "IModel":
                    // An empty name makes WPF re-read every binding after the model is replaced.
                    // The list is then refiltered against the new slab, but the stored loop value
                    // is left untouched.
                    OnPropertyChanged ( string.Empty );
                    RefreshUpperLoopList(false);
                    break;

                case "Slab.SlabType":
                    // Slab type is one input to all three visibility rules, so each one is
                    // re-raised.
                    OnPropertyChanged ( nameof ( VerificationOfShear_Visibility ) );
                    OnPropertyChanged ( nameof ( JointHorizontalAlignment_Visibility ) );
                    OnPropertyChanged ( nameof ( JointVerticalAlignment_Visibility ) );
                    break;

                // Any of the three thicknesses changes the girder height. The list is refiltered,
                // and a selection that no longer fits is moved.
                case "Slab.h":
                case "Slab.co":
                case "Slab.cu":
                    RefreshUpperLoopList(true);
                    break;

                // These flags feed only the two joint-alignment visibility rules, so only those
                // are re-raised.
                case "Pririra.JointParallelToFDB":
                case "Pririra.JointPerpendicularToFDB":
                case "Pririra.DirectionOfFDB":
                    OnPropertyChanged ( nameof ( JointHorizontalAlignment_Visibility ) );
                    OnPropertyChanged ( nameof ( JointVerticalAlignment_Visibility ) );
                    break;
            }

        }

        /// <summary>
        /// featureの有効無効を切り替える
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        private bool UpperLoopViewFilter ( object item )
        {
            // Items are the boxed ints from m_UpperLoopView's list, so the cast matches. Example:
            // at a height of 190, 3 passes on the range check while 5 fails both checks.
            var upperLoop = (int)item;
            if ( upperLoop >= 2 && upperLoop <= 4 )
            {
                return true;
            }

            if ( latticeGirderHeigh > 199 )
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// featureの有効無効を切り替える
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        private bool SurfaceRoughnessViewFilter ( object item ) => (ESurfaceRoughness)item switch
            {
                ESurfaceRoughness.Smooth => true,
                ESurfaceRoughness.Medium => true,
                ESurfaceRoughness.Rough => this.plusService.Enabled,
                ESurfaceRoughness.Plus => this.plusService.Enabled,
                _ => this.plusService.Enabled
        };

        /// <summary>
        /// 上部の輪を再検討
        /// </summary>
        private void RefreshUpperLoopList(bool refreshUpperLoopValue)
        {
            // 今入ってる値
            var currentUpperLoop = UpperLoop_Value;

            // The selection was captured before this line, so the decision below compares it with
            // the new height.
            latticeGirderHeigh = MathPlus.RoundUp ( Position.Geometry.Slab.h.get_Value ( Linear.mm )- Position.Geometry.Slab.Co.get_Value ( Linear.mm ) - Position.Geometry.Slab.Cu.get_Value( Linear.mm ), -1 );
            // Refresh re-runs UpperLoopViewFilter against the new height, adding or removing 5 and
            // 6.
            m_UpperLoopView.View.Refresh ();

            // The model-swap path stops here and keeps whatever value the loaded model holds.
            if ( !refreshUpperLoopValue )
            {
                return;
            }

            // Tall girders move a selection of 4 up to 5, while 2, 3, 5 and 6 stay. Example: the
            // height rises from 190 to 210 with 4 selected, and the value becomes 5.
            if ( latticeGirderHeigh > 199 )
            {
                if ( currentUpperLoop == 4 )
                {
                    UpperLoop_Value = 5;
                    OnPropertyChanged ( nameof ( UpperLoop_Value ) );
                }
            }
            else
            {
                // Short girders no longer list 5 or 6, so either of those drops to 4, the largest
                // entry still shown.
                if ( currentUpperLoop >= 5 )
                {
                    UpperLoop_Value = 4;
                    OnPropertyChanged ( nameof ( UpperLoop_Value ));
                }
            }

        }

        /// <summary>
        /// Called from the handler attached in the constructor. Refreshing the roughness view makes
        /// SurfaceRoughnessViewFilter read plusService.Enabled again after an unlock or activation
        /// change.
        /// </summary>
        void PlusServicePropertyChanged(object s, PropertyChangedEventArgs e)
        {
            switch ( e.PropertyName )
            {
                case nameof ( plusService.IsUnlock ):
                case nameof ( plusService.IsActive ):
                    this.m_SurfaceRoughnessView.View.Refresh ();
                    break;
            }
        }

    }

}
