' Maps a data container's chipset to the chip control's chip type, checks module licenses, and
' defines the instrument configuration error codes and two shared constants. GetChipType decides
' first by the chipset's Type, then by the first chip's assay class and subclass.
' IsAnyPackInstalled queries the default license object exposed through UpgradeSupport. No state
' is kept between calls.
Imports Agilent.Common.UI.ControlSupport
Imports Agilent.Bioanalyzer.LabChipContext
Imports Agilent.Common.Diagnostics
Imports Agilent.Common.Types
Imports Agilent.Bioanalyzer.Instrument
Imports Agilent.BioAnalyzer.Instrument.Types
Imports Interop


Module modInstrumentUtility

#Region "Define ChipType property"
    ''' <summary>
    ''' Decisions go in order: Type first, then class, then subclass. Example: ASSAY_RUN with
    ''' CLASS_DNA and SUBCLASS_DNA_HS ends as CHIPTYPE_MOLECULAR, while SUBCLASS_DNA_LMW under the
    ''' same class gives CHIPTYPE_RNA_pCHIP. If Type matches none of the three branches, or an
    ''' adulteration assay's subclass is not NSC, chipType stays at the enum's zero default.
    ''' </summary>
    Public Function GetChipType(ByRef ifcChipset As AgtDataContainer.IChipset) As ChipControl.ChipType

        Dim chipType As ChipControl.ChipType
        Dim type As AgtDataContainer.TypeConstants = ifcChipset.Type
        ' Class and subclass are read from the first chip before Type is examined. The chipset
        ' therefore needs a first chip with an assay header even when Type is CHIPSET and these
        ' values go unused.
        Dim classType As AgtDataContainer.ClassConstants = ifcChipset.Chips.First().AssayHeader.Class
        Dim subclassType As AgtDataContainer.SubClassConstants = ifcChipset.Chips.First().AssayHeader.SubClass

        If type = AgtDataContainer.TypeConstants.CHIPSET Then
            chipType = ChipControl.ChipType.CHIPTYPE_INSTR_DIAG
        ElseIf type = AgtDataContainer.TypeConstants.ASSAY_RUN Then
            If classType = AgtDataContainer.ClassConstants.CLASS_DNA Then
                If subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_DNA_PRODUCTION_HR Then
                    chipType = ChipControl.ChipType.CHIPTYPE_DNA_pCHIP_INVALIDATED
                ElseIf subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_DNA_PCR_PRODUCT Or _
                            subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_DNA_PRODUCTION_LR_DEFAULT Or _
                            subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_DNA_HS Then
                    chipType = ChipControl.ChipType.CHIPTYPE_MOLECULAR
                ElseIf subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_DNA_LMW Then
                    chipType = ChipControl.ChipType.CHIPTYPE_RNA_pCHIP
                Else
                    chipType = ChipControl.ChipType.CHIPTYPE_DNA
                End If

            ElseIf classType = AgtDataContainer.ClassConstants.CLASS_CELL Then

                If subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_CELL_RNA_Plant_Default Or _
                            subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_CELL_RNA_Pico_Default Or _
                            subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_CELL_RNA_Nano_Default Or _
                            subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_CELL_RNA_Generic_Default Then
                    chipType = ChipControl.ChipType.CHIPTYPE_RNA
                ElseIf subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_CELL_RNA_Pico_PRO_Protein_Default Or _
                            subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_CELL_RNA_Plant_PRO_Protein_Default Or _
                            subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_CELL_RNA_Generic_PRO_Protein_Default Or _
                            subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_CELL_RNA_Nano_PRO_Protein_Default Then
                    chipType = ChipControl.ChipType.CHIPTYPE_PROTEIN
                ElseIf subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_CELL_SMALL_MOLECULE_Default Then
                    chipType = ChipControl.ChipType.CHIPTYPE_MICRORNA
                Else
                    chipType = ChipControl.ChipType.CHIPTYPE_CELLULAR
                End If
            ElseIf classType = AgtDataContainer.ClassConstants.CLASS_DIVERSILAB_ASSAY Then
                chipType = ChipControl.ChipType.CHIPTYPE_DIVERSILAB
            ElseIf classType = AgtDataContainer.ClassConstants.CLASS_GLYCAN_ASSAY Then
                If subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_LIPID_NSC Then
                    chipType = ChipControl.ChipType.CHIPCTRL_LIPID_CHIP
                Else
                    chipType = ChipControl.ChipType.CHIPTYPE_GLYCAN
                End If

            ElseIf classType = AgtDataContainer.ClassConstants.CLASS_ADULTERATION_ASSAY Then
                If subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_ADULTERATION_NSC Then
                    chipType = ChipControl.ChipType.CHIPTYPE_MOLECULAR
                End If

            End If

        ElseIf type = AgtDataContainer.TypeConstants.VALIDATION Then
            'Validation chips other than lipid chips are treated as Cellular
            If subclassType = AgtDataContainer.SubClassConstants.SUBCLASS_LIPID_NSC Then
                chipType = ChipControl.ChipType.CHIPCTRL_LIPID_CHIP
            Else
                chipType = ChipControl.ChipType.CHIPTYPE_CELLULAR
            End If

        End If

        Return chipType
    End Function
#End Region

#Region "License Checking Enums"
    Public Function IsAnyPackInstalled() As Boolean
        ' And and Or do not short-circuit, so all three license calls run every time. The result
        ' is True only when the software module is licensed together with the cell or the
        ' molecular module.
        Return CType(UpgradeSupport.AgtLicenseAccessCProductId_definst, Interop.AgtLicenseAccess._CProductId).IsSoftwareModuleLicensed() _
            And (CType(UpgradeSupport.AgtLicenseAccessCProductId_definst, Interop.AgtLicenseAccess._CProductId).IsCellModuleLicensed() _
            Or CType(UpgradeSupport.AgtLicenseAccessCProductId_definst, Interop.AgtLicenseAccess._CProductId).IsMolecularModuleLicensed())
    End Function

    Public Enum enumInstConfigError
        ''' <summary>
        ''' Zero is the no-error code, so a default enumInstConfigError means no error; the other
        ''' codes run 1 to 8 without gaps.
        ''' </summary>
        INST_CONFIG_ERROR_NO = 0
        INST_CONFIG_ERROR_NOT_READY = 1
        INST_CONFIG_ERROR_SELECTION = 2
        INST_CONFIG_ERROR_CLAMSHELL = 3
        INST_CONFIG_ERROR_LICENSE = 4
        INST_CONFIG_ERROR_CHIP_DETECTION = 5
        INST_CONFIG_ERROR_NOT_VALIDATED = 6
        INST_CONFIG_ERROR_NOT_ALLOWED_TO_RUN = 7
        INST_CONFIG_ERROR_NOT_ALLOWED_TO_RUN_DATA_FILE = 8
    End Enum
#End Region

#Region "Define Constants"
    Public Const SEPERATOR As String = "_"
    Public Const COUNTER_UPPER_LIMIT As Short = 1000
#End Region

End Module
