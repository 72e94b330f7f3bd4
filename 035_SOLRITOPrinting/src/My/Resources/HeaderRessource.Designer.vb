Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Class HeaderRessource

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("SOLRITO.Printing.HeaderRessource", GetType(HeaderRessource).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to according to calculation base
        '''</summary>
        Friend Shared ReadOnly Property AccordingToCalculationBase() As String
            Get
                Return ResourceManager.GetString("AccordingToCalculationBase", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to and Dalnono HDB punching shear reinforcement in accordance with European Technical Assessment ETA-12/0454 and declaration of performance H09-12/0454-11
        '''</summary>
        Friend Shared ReadOnly Property AndDalnonoHDBPunchingShearReinforcementInAccordanceWithEuropeanTechnicalAssessmentETA120454AndMeldatorDeclarationOfPerformanceH0912045411() As String
            Get
                Return ResourceManager.GetString("AndDalnonoHDBPunchingShearReinforcementInAccordanceWithEuropeanTechnicalAssessmentETA120454AndMeldatorDeclarationOfPerformanceH0912045411", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to and the supplementary regulations of EOTA TR 060
        '''</summary>
        Friend Shared ReadOnly Property AndTheSupplementaryRegulationsOfEOTATR060() As String
            Get
                Return ResourceManager.GetString("AndTheSupplementaryRegulationsOfEOTATR060", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to applicable with
        '''</summary>
        Friend Shared ReadOnly Property ApplicableWith() As String
            Get
                Return ResourceManager.GetString("ApplicableWith", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Europe
        '''</summary>
        Friend Shared ReadOnly Property CalculationBasisAddonEurope() As String
            Get
                Return ResourceManager.GetString("CalculationBasisAddonEurope", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to calculation program
        '''</summary>
        Friend Shared ReadOnly Property CalculationProgramm() As String
            Get
                Return ResourceManager.GetString("CalculationProgramm", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dalnono calculation program HDB, version {0}, design bases EUROCODE 2 and the supplementary regulations of EOTA TR 060
        '''</summary>
        Friend Shared ReadOnly Property DalnonoCalculationProgramHDBVersion0DesignBasesEUROCODE2AndTheSupplementaryRegulationsOfEOTATR060() As String
            Get
                Return ResourceManager.GetString("DalnonoCalculationProgramHDBVersion0DesignBasesEUROCODE2AndTheSupplementaryRegulationsOfEOTATR060", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dalnono calculation program HDB, version {0}, design bases Eurocode 2
        '''</summary>
        Friend Shared ReadOnly Property DalnonoCalculationProgramHDBVersion0DesignBasesEurocode2() As String
            Get
                Return ResourceManager.GetString("DalnonoCalculationProgramHDBVersion0DesignBasesEurocode2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dalnono calculation program HDB, version {0}, design bases Eurocode 2 and the supplementary regulations of EOTA TR 079
        '''</summary>
        Friend Shared ReadOnly Property DalnonoCalculationProgramHDBVersion0DesignBasesEurocode2AndTheSupplementaryRegulationsOfEOTATR079() As String
            Get
                Return ResourceManager.GetString("DalnonoCalculationProgramHDBVersion0DesignBasesEurocode2AndTheSupplementaryRegulationsOfEOTATR079", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dalnono DURA steel head punching shear reinforcement in accordance with national technical approval / general construction technique permit no. Z-15.5-382
        '''</summary>
        Friend Shared ReadOnly Property DalnonoDURASteelHeadPunchingShearReinforcementInAccordanceWithNationalTechnicalApprovalGeneralConstructionTechniquePermitNoZ155382() As String
            Get
                Return ResourceManager.GetString("DalnonoDURASteelHeadPunchingShearReinforcementInAccordanceWithNationalTechnicalApprovalGeneralConstructionTechniquePermitNoZ155382", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dalnono HDB punching shear reinforcement in accordance with European Technical Assessment ETA-12/0454 and declaration of performance H09-12/0454-11
        '''</summary>
        Friend Shared ReadOnly Property DalnonoHDBPunchingShearReinforcementInAccordanceWithEuropeanTechnicalAssessmentETA120454AndMeldatorDeclarationOfPerformanceH0912045411() As String
            Get
                Return ResourceManager.GetString("DalnonoHDBPunchingShearReinforcementInAccordanceWithEuropeanTechnicalAssessmentETA120454AndMeldatorDeclarationOfPerformanceH0912045411", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dalnono HDB-Z punching shear reinforcement in accordance with European Technical Assessment ETA-22/0360 and declaration of performance H09-22/0360
        '''</summary>
        Friend Shared ReadOnly Property DalnonoHDBZPunchingShearReinforcementInAccordanceWithEuropeanTechnicalAssessmentETA220360AndMeldatorDeclarationOfPerformanceH09220360() As String
            Get
                Return ResourceManager.GetString("DalnonoHDBZPunchingShearReinforcementInAccordanceWithEuropeanTechnicalAssessmentETA220360AndMeldatorDeclarationOfPerformanceH09220360", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dalnono Lanladex
        '''</summary>
        Friend Shared ReadOnly Property DalnonoLanladex() As String
            Get
                Return ResourceManager.GetString("DalnonoLanladex", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to DIN EN 1992-1-1
        '''</summary>
        Friend Shared ReadOnly Property EC2NormString() As String
            Get
                Return ResourceManager.GetString("EC2NormString", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Austria: general construction technique permit
        '''</summary>
        Friend Shared ReadOnly Property GermanyGeneralConstructionTechniquePermit_A() As String
            Get
                Return ResourceManager.GetString("GermanyGeneralConstructionTechniquePermit_A", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Germany: general construction technique permit
        '''</summary>
        Friend Shared ReadOnly Property GermanyGeneralConstructionTechniquePermit_D() As String
            Get
                Return ResourceManager.GetString("GermanyGeneralConstructionTechniquePermit_D", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Germany: general construction technique permit Z-15.1-249
        '''</summary>
        Friend Shared ReadOnly Property GermanyGeneralConstructionTechniquePermit_HDB_D() As String
            Get
                Return ResourceManager.GetString("GermanyGeneralConstructionTechniquePermit_HDB_D", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Europe: European Technical Assessment ETA-12/0454
        '''</summary>
        Friend Shared ReadOnly Property GermanyGeneralConstructionTechniquePermit_HDB_EU() As String
            Get
                Return ResourceManager.GetString("GermanyGeneralConstructionTechniquePermit_HDB_EU", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Norway: European Technical Assessment ETA-12/0454
        '''</summary>
        Friend Shared ReadOnly Property GermanyGeneralConstructionTechniquePermit_HDB_NOR() As String
            Get
                Return ResourceManager.GetString("GermanyGeneralConstructionTechniquePermit_HDB_NOR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Poland: European Technical Assessment ETA-12/0454
        '''</summary>
        Friend Shared ReadOnly Property GermanyGeneralConstructionTechniquePermit_HDB_PL() As String
            Get
                Return ResourceManager.GetString("GermanyGeneralConstructionTechniquePermit_HDB_PL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Sweden: European Technical Assessment ETA-12/0454
        '''</summary>
        Friend Shared ReadOnly Property GermanyGeneralConstructionTechniquePermit_HDB_SWE() As String
            Get
                Return ResourceManager.GetString("GermanyGeneralConstructionTechniquePermit_HDB_SWE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Poland: general construction technique permit
        '''</summary>
        Friend Shared ReadOnly Property GermanyGeneralConstructionTechniquePermit_PL() As String
            Get
                Return ResourceManager.GetString("GermanyGeneralConstructionTechniquePermit_PL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to punching shear reinforcement
        '''</summary>
        Friend Shared ReadOnly Property PunchingShearReinforcement() As String
            Get
                Return ResourceManager.GetString("PunchingShearReinforcement", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to report Prof. Hegger / Prof. Roeser
        '''</summary>
        Friend Shared ReadOnly Property ReportDHeggerRoeser() As String
            Get
                Return ResourceManager.GetString("ReportDHeggerRoeser", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to shear reinforcement for slabs
        '''</summary>
        Friend Shared ReadOnly Property ShearReinforcementForSlabs() As String
            Get
                Return ResourceManager.GetString("ShearReinforcementForSlabs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to special construction
        '''</summary>
        Friend Shared ReadOnly Property SpecialConstruction() As String
            Get
                Return ResourceManager.GetString("SpecialConstruction", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The design including the static values does only apply to the punching shear reinforcement named here.
        '''</summary>
        Friend Shared ReadOnly Property TheDesignIncludingTheStaticValuesDoesOnlyApply() As String
            Get
                Return ResourceManager.GetString("TheDesignIncludingTheStaticValuesDoesOnlyApply", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to version
        '''</summary>
        Friend Shared ReadOnly Property Version() As String
            Get
                Return ResourceManager.GetString("Version", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
