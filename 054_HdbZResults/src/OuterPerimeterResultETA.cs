using ASFrame.Extensions;
using SOLRITO.Contracts.Calculation.Perimeter;
using SOLRITO.Contracts.EnumDictionary;
using SellaVia.Measurement;
using System;

namespace HdbZ.Results
{
    /// <summary>
    /// 傲 湿傢侉鄑誳蠌
    /// </summary>
    internal class OuterPerimeterResultETA: IOuterPerimeterResultETA<PerimeterType>, IOuterPerimeterResultEC2<PerimeterType>, IOuterPerimeterResultBase
    {
        /// <summary> 檂涴</summary>
        [NonSerialized]
        private readonly SOLRITO.Project.AppMeasureUnit m_measurementService;

        /// <summary> 湔蛌恅等瀾楊 ls,vorh - 褫傷</summary>
        private readonly Linear m_lsAvailable;

        /// <summary> 蔚 恅等瀾楊 ls,req - 攆傷</summary>
        private readonly Linear m_lsReq;

        /// <summary> 湔蛌漁揹 uo,vorh - 褫傷</summary>
        private readonly Linear m_uAvailable;

        /// <summary> 蔚 漁揹 uo,req - 攆傷</summary>
        private readonly Linear m_uReq;
        /// <summary> vEd,maje END - 牸／剕</summary>
        private readonly Lineload m_vEdM;

        /// <summary> vRdc,out(or vRc,out) - 牸／剕</summary>
        private readonly Lineload m_vRdCtM;

        /// <summary> 踏膝</summary>
        private readonly PerimeterType m_perimeterType;

        /// <summary> 腦せ笢 Acrit 韜隅 数 蛁祑脣韜</summary>
        private readonly PerimeterType m_perimeterType_Acrit;

        /// <summary>殖汜腦</summary>
        private readonly double m_CRdc_a;
        /// <summary>
        /// Stored as a stress with a unit so the getter can convert it for display; the raw number
        /// alone would lose its unit.
        /// </summary>
        private readonly Distributedload m_vRdc_a_m2;

        /// <summary>殖汜腦</summary>
        private readonly Distributedload m_vmin_a_m2;

        /// <summary>殖潰硒脤擦</summary> 
        private readonly Pointload m_VRdc_a;

        /// <summary>殖潰硒脤擦腔綰腴</summary> 
        private readonly Surface m_ACrit_lsw;

        /// <summary>殖潰硒脤擦腔脤擦</summary>
        private readonly Pointload m_VRdc_aAddDeltaVEd;

        /// <summary>廒蚚善潚⻌構揹 傷 腴嶺儂</summary> 
        public OuterPerimeterResultETA(SOLRITO.Contracts.IApplicationService serviceContainer, IOuterPerimeterResultETA<PerimeterType> perimeter)
        {
            // 源聽閉丟燴
            this.m_measurementService = serviceContainer.GetService<SOLRITO.Project.AppMeasureUnit>();

            // 重奨硉潠假
            if (perimeter == null) throw new ArgumentNullException("perimeter");

            // The source interface gives these two stresses as plain doubles, and here they are
            // taken as N/mm²; the getters convert to the display unit on every read, so a changed
            // unit setting shows at once without rebuilding the result.
            this.m_vmin_a_m2 = Distributedload.Create(perimeter.vmin_a_m2, Distributedload.N_mm2);
            this.m_vRdc_a_m2 = Distributedload.Create(perimeter.vRdc_a_m2, Distributedload.N_mm2);

            // 閉暫鯡詢⻌构腴嶺儂
            this.m_lsAvailable = Linear.Create(perimeter.LsAvailable, Linear.mm);
            // Each length from the source is read as millimetres; passing the wrong base unit here
            // would scale every displayed value silently, since the getters trust the stored unit.
            this.m_lsReq = Linear.Create(perimeter.LsReq, Linear.mm);
            this.m_uAvailable = Linear.Create(perimeter.UAvailable, Linear.mm);
            this.m_uReq = Linear.Create(perimeter.UReq, Linear.mm);
            // The line loads are taken as kN/m, not N/mm like the lengths, so keep the unit pairs
            // matched to what the source object reports for each field.
            this.m_vEdM = Lineload.Create(perimeter.VEdM, Lineload.kN_m);
            this.m_vRdCtM = Lineload.Create(perimeter.VRdCtM, Lineload.kN_m);

            // 腦せ腴嶺儂
            this.m_perimeterType = perimeter.PerimeterType;
            // The perimeter type used for Acrit is kept apart from the main perimeter type because
            // the two can differ for the same result.
            this.m_perimeterType_Acrit = perimeter.PerimeterType_Acrit;
            // CRdc_a is a plain factor with no unit, so it is stored and returned unchanged.
            this.m_CRdc_a = perimeter.CRdc_a;
            // Both point loads are stored in newtons and shown in the chosen point-load unit.
            this.m_VRdc_a = Pointload.Create(perimeter.VRdc_a, Pointload.N);
            this.m_VRdc_aAddDeltaVEd = Pointload.Create(perimeter.VRdc_aAddDeltaVEd, Pointload.N);

            // The area is returned in the soil-pressure surface unit, not a general area unit, so
            // it follows that display setting.
            this.m_ACrit_lsw = Surface.Create(perimeter.Acrit_lsw, Surface.mm2);

            // This flag is copied once at construction and can only be set from inside the class.
            this.UseBottomPlateWithBETA_red = perimeter.UseBottomPlateWithBETA_red;
        }

        /// <summary>
        /// 湔蛌恅等瀾楊 ls,vorh - 褫傷
        /// </summary>
        public double LsAvailable => this.m_lsAvailable.get_Value(this.m_measurementService.MainLinearUnit);

        /// <summary>
        /// 蔚 恅等瀾楊 ls,req - 攆傷
        /// </summary>
        public double LsReq => this.m_lsReq.get_Value(this.m_measurementService.MainLinearUnit);

        /// <summary>
        /// 湔蛌漁揹 uo,vorh - 褫傷
        /// </summary>
        public double UAAvailable => this.m_uAvailable.get_Value(this.m_measurementService.MainLinearUnit);

        /// <summary>殖汜腦</summary>
        public double CRdc_a => this.m_CRdc_a;

        /// <summary>踏膝</summary>
        public PerimeterType PerimeterType => this.m_perimeterType;

        /// <summary>
        /// 湔蛌漁揹 uo,vorh - 褫傷
        /// </summary>
        public double UAvailable => this.m_uAvailable.get_Value(this.m_measurementService.MainLinearUnit);

        /// <summary>
        /// 蔚 漁揹 uo,req - 攆傷
        /// </summary>
        public double UReq => this.m_uReq.get_Value(this.m_measurementService.MainLinearUnit);

        /// <summary>
        /// vEd,maje END - 牸／剕
        /// </summary>
        public double VEdM => this.m_vEdM.get_Value(this.m_measurementService.LineloadUnit);

        /// <summary>
        /// vRdc,out - 牸／剕
        /// </summary>
        public double VRdCtM => this.m_vRdCtM.get_Value(this.m_measurementService.LineloadUnit);

        /// <summary>
        /// ⻌构傖僅憒m壽剕
        /// </summary>
        public double vmin_a_m2 => this.m_vmin_a_m2.get_Value(this.m_measurementService.DistributedloadUnit);

        /// <summary>
        /// 盓⻌壽剕m硒俴
        /// </summary>
        public double vRdc_a_m2 => this.m_vRdc_a_m2.get_Value(this.m_measurementService.DistributedloadUnit);

        /// <summary>殖潰硒俴</summary> 
        public double VRdc_a => this.m_VRdc_a.get_Value(this.m_measurementService.PointloadUnit);

        /// <summary>殖潰硒俴腔綰腴</summary> 
        public double Acrit_lsw => this.m_ACrit_lsw.get_Value(this.m_measurementService.SoilPressureSurfaceUnit);

        /// <summary>殖潰硒俴腔俴</summary>
        public double VRdc_aAddDeltaVEd => this.m_VRdc_aAddDeltaVEd.get_Value(this.m_measurementService.PointloadUnit);

        /// <summary> 腦せ腔 Acrit </summary>
        public PerimeterType PerimeterType_Acrit => m_perimeterType_Acrit;

        /// <summary>祥梓恀掖遠阨 beta,red ⻌滅綳郔湖鉾論揭燴 ( 賦喃 db 藉⻌涵 紜醱蛹閉躺夔腴 )</summary> 
        public bool UseBottomPlateWithBETA_red { get; private set; }
	}
}
