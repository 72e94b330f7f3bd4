/*
 * Hosts the 3D view box inside the tool strip container and serves as the model editing window
 * built on frmViewEdit3D. ServiceContainer and Model are read and written through the
 * AllPlanGraphic given to the constructor. LinearUnit goes through the MeasurementUnitControler
 * that this form shares with that graphic. Execute turns string view commands into preset viewport
 * rotations, refreshes the viewport and then always hands the parameter on to the base form.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using SellaVia.ViewGraphic;
using SOLRITO.AllPlan.Contracts;
using SellaVia.Measurement;
using SOLRITO.Contracts;

namespace SOLRITO.AllPlan.UI
{
    /// <summary>
    /// 主窗口。模型编辑界面。从3D算法库模版修改得到
    /// </summary>
    class frmAllPlanViewEdit : frmViewEdit3D, IMouseOverObserver, IMouseClickObserver,INotifyPropertyChanged
    {
        private System.ComponentModel.IContainer components;

        #region INotifyPropertyChanged 成员
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        /// <summary>
        /// graphic must not be null, because its MeasurementUnitControler is read straight away.
        /// InitializeComponent runs first, before Graphic is set, so nothing it triggers may touch
        /// Model or ServiceContainer.
        /// </summary>
        public frmAllPlanViewEdit(AllPlanGraphic graphic)
        {
            InitializeComponent();
            this.Graphic = graphic;
            // This copies a reference, not a value. The form and the graphic then hold the same
            // controller, so a unit set here is the unit the graphic sees.
            this.MeasurementUnitControler = graphic.MeasurementUnitControler ;
        }
        protected MeasurementUnitControler MeasurementUnitControler { get; set; }

        new public vp_Picture Picture // 好像因为和BaseFrame中的不是完全一样，导致缺省值引用。重载一下
        {
            get
            {
                return base.Picture;
            }
            set
            {
                base.Picture = value;
            }
        }
        /// <summary>
        /// Hides the base LinearUnit and forwards to the shared controller. A change raises the
        /// controller's PropertyChanged, not this form's.
        /// </summary>
        new public MeasurementUnit<Linear> LinearUnit
        {
            get
            {
                return this.MeasurementUnitControler.LinearUnit;
            }
            set
            {
                this.MeasurementUnitControler.LinearUnit = value;
            }
        }

        /// <summary>
        /// Set only in the constructor. Every forwarding property below reads through it.
        /// </summary>
        internal AllPlanGraphic Graphic { get; private set; }
        /// <summary>
        /// The value is stored on Graphic, not on the form, so it stays in step with the graphic.
        /// DebuggerStepThrough stops the debugger from stepping into these trivial forwards.
        /// </summary>
        new public IApplicationService ServiceContainer
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return this.Graphic.ServiceContainer;
            }
            [System.Diagnostics.DebuggerStepThrough]
            set
            {
                this.Graphic.ServiceContainer = value;
            }
            
        }
        new public IAllPlanModel Model
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return this.Graphic.Model ;
            }
            [System.Diagnostics.DebuggerStepThrough]
            set
            {
                this.Graphic.Model = value;
            }
        }
        #region IMouseOverObserver 成员

        public void MouseOverChanged(object sender, MouseOverEventArgs e)
        {
        }

        #endregion

        #region IMouseClickObserver 成员

        public void MouseClick(object sender, MouseClickEventArgs e)
        {
        }

        #endregion
        private void frmAllPlanViewEdit_Load(object sender, EventArgs e)
        {
            // 显示主窗口，将3D视景容器加到窗体上。自动聚焦不管用，所以关闭掉了。
            this.AutoFocus = false;
            ShowCoverOnly = true;
            ViewBox.BorderStyle = BorderStyle.Fixed3D;
            // InitializeComponent first added ViewBox to the form itself. Adding it to the content
            // panel moves it there, because a WinForms control has only one parent.
            ToolStripContainer1.ContentPanel.Controls.Add(ViewBox);
        }


        #region 视角变换

        /// <summary>
        /// 对命令的响应
        /// </summary>
        /// <param name="parameter"></param>
        public override void Execute(object parameter)
        {
            // 标准视角
            if (parameter is string)
            {
                // If the viewport is not 3D, no rotation is applied, but it is still refreshed
                // below.
                vp_Viewport3D Viewport = Picture.Viewport as vp_Viewport3D;
                if (Viewport != null)
                {
                    // Init is called before every preset, and ViewTop adds nothing after it. So
                    // each preset starts from the state Init leaves, and the top view is that
                    // state as it is.
                    Viewport.Rot3D.Init();
                    switch ((string)parameter)
                    {
                        case "ViewTop":
                            break;
                        case "ViewBottom":
                            Viewport.Rot3D.RotX(180);
                            break;
                        // The order matters: the X tilt of -90 comes first, then the Z turn of +90
                        // for left or -90 for right. Front keeps only the tilt, and back adds a Z
                        // turn of 180.
                        case "ViewLeft":
                            Viewport.Rot3D.RotX(-90);
                            Viewport.Rot3D.RotZ(90);
                            break;
                        case "ViewRight":
                            Viewport.Rot3D.RotX(-90);
                            Viewport.Rot3D.RotZ(-90);
                            break;
                        case "ViewFront":
                            Viewport.Rot3D.RotX(-90);
                            break;
                        case "ViewBack":
                            Viewport.Rot3D.RotX(-90);
                            Viewport.Rot3D.RotZ(180);
                            break;
                        // The diagonal views share a -60 tilt and differ only in the Z turn. SW at
                        // 40 and NE at -140 are 180 apart, as are SE at -40 and NW at 140, so the
                        // views come in opposite pairs.
                        case "ViewSW":
                            Viewport.Rot3D.RotX(-60);
                            Viewport.Rot3D.RotZ(40);
                            break;
                        case "ViewSE":
                            Viewport.Rot3D.RotX(-60);
                            Viewport.Rot3D.RotZ(-40);
                            break;
                        case "ViewNE":
                            Viewport.Rot3D.RotX(-60);
                            Viewport.Rot3D.RotZ(-140);
                            break;
                        case "ViewNW":
                            Viewport.Rot3D.RotX(-60);
                            Viewport.Rot3D.RotZ(140);
                            break;
                    }
                }
                // Runs for every string parameter, including names no case matches, so the
                // viewport is redrawn even when its rotation did not change.
                Picture.Viewport .Refresh();
            }
            // Called for all parameters, strings included, so the base form still sees the view
            // commands after they are handled here.
            base.Execute(parameter);
        }

        #endregion

        protected override string  GetFileName()
        {
            return base .GetFileName ();
        }

        /// <summary>
        /// Raises this form's own PropertyChanged, which is separate from the controller's event.
        /// </summary>
        private void firePropertyChangedEvent(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

  

        /// <summary> 
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            // components is disposed only on an explicit Dispose call and only when the designer
            // created it. Base cleanup always follows.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.ToolStripContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ViewBox)).BeginInit();
            this.SuspendLayout();
            // 
            // ToolStripContainer1
            // 
            this.ToolStripContainer1.ContentPanel.Size = new System.Drawing.Size(408, 283);
            this.ToolStripContainer1.Size = new System.Drawing.Size(456, 355);
            // 
            // ViewBox
            // 
            this.ViewBox.Size = new System.Drawing.Size(456, 355);
            // 
            // frmAllPlanViewEdit
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(456, 355);
            this.Controls.Add(this.ViewBox);
            this.Name = "frmAllPlanViewEdit";
            this.Text = "frmAllPlanViewEdit";
            this.Load += new System.EventHandler(this.frmAllPlanViewEdit_Load);
            this.ToolStripContainer1.ResumeLayout(false);
            this.ToolStripContainer1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ViewBox)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
