' Fills two caller-supplied lists with VBIDCostShare entries chosen by a type key, so other
' validation code can walk paired field references instead of naming each field itself. One sub
' does the work. A chain of string tests selects at most one block of Add calls. Each Add passes a
' first field on v, a second field on v, a section label string, and either Nothing or a
' comma-separated list of field names. Fields_MC and Fields_NMC are the only outputs: nothing is
' returned, nothing is cleared first, and a key that no test matches leaves both lists exactly as
' they were.
Partial Module basPBPValidate

    ''' <summary>
    ''' Callers must pass list instances that already exist. Every branch that adds anything adds to
    ''' both lists, except DEDUCT_SectionB, which touches only Fields_MC, so a Nothing list raises
    ''' NullReferenceException at its first Add in any branch that uses it. ByRef is never used to
    ''' swap in a new list; the objects passed in are the ones that grow. Entries are appended after
    ''' whatever the lists already hold, so calling twice with "COINS" on the same lists leaves
    ''' every COINS entry in them twice.
    ''' </summary>
    Public Sub ValidateB19a_GetCostSharingFields(ByVal inB19aTypeFields As String, ByRef Fields_MC As List(Of basValidateStructures.VBIDCostShare), ByRef Fields_NMC As List(Of basValidateStructures.VBIDCostShare))

        ' The tests run top to bottom and the first match wins, so one block runs, or none. Every
        ' test except the third compares the whole string with =, so "COINS" does not also catch
        ' "COINS_INP"; the later suffixed keys reach their own blocks only because these earlier
        ' equality tests fail for them. Whether = ignores case depends on the Option Compare
        ' setting in force. A Nothing key fails both = tests, because VB compares Nothing as an
        ' empty string, and then reaches Contains, which throws NullReferenceException.
        If inB19aTypeFields = "COINS" Then

            'MC Coins

            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_CRS_MAX, v.PBP_B3_COINS_PCT_MC_MAX_CRS, "B3", Nothing))
            ' In each MC COINS entry, the first argument is a B19A maximum and the second is the
            ' matching maximum from the section named by the label. Several B3 entries share the
            ' label "B3" but each has its own pair, so the label alone does not identify an entry.
            ' Worked example: a "COINS" call on two empty lists ends with 52 entries in Fields_MC
            ' and 65 in Fields_NMC.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ICRS_MAX, v.PBP_B3_COINS_PCT_MC_MAX_ICRS, "B3", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_PRS_MAX, v.PBP_B3_COINS_PCT_MC_MAX_PRS, "B3", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_SETPAD_MAX, v.PBP_B3_COINS_PCT_MC_MAX_SETPAD, "B3", Nothing))
            ' The label follows the section of the second field, not the wording of the B19A name:
            ' the emergency pair gets "B4a" and the urgent pair gets "B4b". When moving or copying
            ' a line, the field and its label have to be changed together.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_EMERG_MAX, v.PBP_B4A_COINS_PCT_MC_MAX, "B4a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_URGENT_MAX, v.PBP_B4B_COINS_PCT_MC_MAX, "B4b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_PARTIAL_MAX, v.PBP_B5_COINS_PCT_MAX, "B5", Nothing))
            ' Entries are appended in the order written. Starting from an empty Fields_MC, index 0
            ' is the CRS pair and index 51 is the HEAR pair at the end of this block. Anything
            ' that reads the list by position depends on this line order.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_HOME_MAX, v.PBP_B6_COINS_PCT_MC_MAX, "B6", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_PRIMARY_MAX, v.PBP_B7A_COINS_PCT_MC_MAX, "B7a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_CHIRO_MAX, v.PBP_B7B_COINS_PCT_MC_MAX, "B7b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OCCUP_MAX, v.PBP_B7C_COINS_PCT_MC_MAX, "B7c", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_SPECIAL_MAX, v.PBP_B7D_COINS_PCT_MC_MAX, "B7d", Nothing))
            ' B7e contributes two entries, this one and the next. Each pairs its own B19A maximum
            ' with a different B7e field, told apart by the IS and GS parts of the names. A pass
            ' over the list therefore meets the B7e label twice.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ISMSS_MAX, v.PBP_B7E_COINS_MCIS_MAXPCT, "B7e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_GSMSS_MAX, v.PBP_B7E_COINS_MCGS_MAXPCT, "B7e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_POD_MAX, v.PBP_B7F_COINS_PCT_MC_MAX, "B7f", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OHCP_MAX, v.PBP_B7G_COINS_MAX_PCT_MC, "B7g", Nothing))
            ' B7h repeats the B7e pattern. Two B19A maxima map to the IS and GS variants of the
            ' B7h coinsurance field, and both entries carry the same "B7h" label.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ISPS_MAX, v.PBP_B7H_COINS_MCIS_MAXPCT, "B7h", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_GSPS_MAX, v.PBP_B7H_COINS_MCGS_MAXPCT, "B7h", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_PTSLPS_MAX, v.PBP_B7I_COINS_PCT_MC_MAX, "B7i", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_TELE_MAX, v.PBP_B7J_COINS_PCT_MC_MAX, "B7j", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OTS_MAX, v.PBP_B7K_COINS_MAX_PCT_MC, "B7k", Nothing))
            ' B8a gets two entries (diagnostic and lab) and B8b gets three. The second-field names
            ' do not share one word order, so each second argument has to be written out by hand;
            ' no naming rule will generate these lines.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DIAG_MAX, v.PBP_B8A_COINS_PCT_DMC_MAX, "B8a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_LAB_MAX, v.PBP_B8A_COINS_PCT_LAB_MAX, "B8a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DRS_MAX, v.PBP_B8B_COINS_PCT_DRS_MAX, "B8b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_TRS_MAX, v.PBP_B8B_COINS_PCT_TMC_MAX, "B8b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_XRAY_MAX, v.PBP_B8B_COINS_PCT_CMC_MAX, "B8b", Nothing))
            ' B9a and B9c each contribute two entries. The B9c pair uses OSA and OSA2 on the B19A
            ' side against the IS and GS variants on the section side.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OHS_MAX, v.PBP_B9A_COINS_OHS_PCT_MAX, "B9a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OBSSERV_MAX, v.PBP_B9A_COINS_OBS_PCT_MAX, "B9a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ASC_MAX, v.PBP_B9B_COINS_PCT_MCMAX, "B9b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OSA_MAX, v.PBP_B9C_COINS_MCIS_MAXPCT, "B9c", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OSA2_MAX, v.PBP_B9C_COINS_MCGS_MAXPCT, "B9c", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OBS_MAX, v.PBP_B9D_COINS_PCT_MC_MAX, "B9d", Nothing))
            ' B10a appears here in Fields_MC with two entries, while B10b entries are added only
            ' to Fields_NMC in this branch. Which list a section lands in is decided line by line,
            ' not by section number.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_AMB_MAX, v.PBP_B10A_COINS_GAS_PCT_MAX, "B10a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_AIRAMB_MAX, v.PBP_B10A_COINS_AAS_PCT_MAX, "B10a", Nothing))
            ' B11b and B11c each get two entries in this block, with separate B19A maxima mapped
            ' to separate section fields.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DME_MAX, v.PBP_B11A_COINS_PCT_MCMAX, "B11a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_PROS_MAX, v.PBP_B11B_COINS_PCT_MCMAX, "B11b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_MEDICAL_MAX, v.PBP_B11B_COINS_PCT_MCMS_MAX, "B11b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DIABSUP_MAX, v.PBP_B11C_COINS_PCT_MCMAX, "B11c", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DIABT_MAX, v.PBP_B11C_COINS_DTSI_MCMAX_PCT, "B11c", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DIAL_MAX, v.PBP_B12_COINS_MAX_PCT_MC, "B12", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_KDES_MAX, v.PBP_B14D_COINS_MC_MAX_PCT, "B14d", Nothing))
            ' Five B14e entries follow, all labelled "B14e". Each pairs a distinct B19A maximum
            ' with a distinct B14e field, so the label repeats while the pairs do not.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_GLAUC_MAX, v.PBP_B14E_COINS_PCT_MAX_GLAUC, "B14e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DIABSMT_MAX, v.PBP_B14E_COINS_PCT_MAX_DIAB, "B14e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_BAR_MAX, v.PBP_B14E_COINS_PCT_MAX_BAR, "B14e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DRE_MAX, v.PBP_B14E_COINS_PCT_MAX_DRE, "B14e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_EKG_MAX, v.PBP_B14E_COINS_PCT_MAX_EKG, "B14e", Nothing))

            ' These two entries take their second fields from MRX_B-prefixed members rather than a
            ' B15-prefixed one, yet carry the label "B15". This shows again that the label is
            ' written independently of the field name.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_CHEMODRUGS_MAX, v.MRX_B_CHEMO_COINS_MAX_PCT, "B15", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OTHBDRUGS_MAX, v.MRX_B_COINS_MAX_PCT, "B15", Nothing))

            ' Fields_MC gets a single B16b entry here, while Fields_NMC later gets seven separate
            ' B16b entries, each with its own B19A maximum.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DENTAL_MAX, v.PBP_B16B_COINS_PCT_MC_MAX, "B16b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_EYEEXAM_MAX, v.PBP_B17A_COINS_PCT_MC_MAX, "B17a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_EYEWEAR_MAX, v.PBP_B17B_COINS_PCT_MC_MAX, "B17b", Nothing))
            ' This is the last MC COINS entry. B18a also appears in the NMC block with two
            ' different pairs, so the same label can occur in both lists.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_HEAR_MAX, v.PBP_B18A_MED_COINS_PCT_MAX, "B18a", Nothing))


            'NMC Coins

            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ACRS_MAX, v.PBP_B3_COINS_PCT_MAX_CRS, "B3", Nothing))
            ' The NMC COINS block pairs B19A maxima whose names carry an extra A (ACRS, AICRS,
            ' APRS) with B3 fields that lack the MC marker. It mirrors the three B3 entries at the
            ' top of Fields_MC without SETPAD.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_AICRS_MAX, v.PBP_B3_COINS_PCT_MAX_ICRS, "B3", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_APRS_MAX, v.PBP_B3_COINS_PCT_MAX_PRS, "B3", Nothing))
            ' The three B4c entries occur only in Fields_NMC, while B4a and B4b occur only in
            ' Fields_MC. A check that needs all B4 entries must read both lists.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_WEC_MAX, v.PBP_B4C_COINS_PCT_WEC_MAX, "B4c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_WUC_MAX, v.PBP_B4C_COINS_PCT_WUC_MAX, "B4c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_WET_MAX, v.PBP_B4C_COINS_PCT_WET_MAX, "B4c", Nothing))
            ' B7b appears in both lists. Fields_MC has one chiropractic pair, and Fields_NMC has
            ' two (RC and OTH), each against its own B7b field.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_CHIRO_RC_MAX, v.PBP_B7B_COINS_PCT_RC_MAX, "B7b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_CHIRO_OTH_MAX, v.PBP_B7B_COINS_PCT_OTHER_MAX, "B7b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_PODRT_MAX, v.PBP_B7F_COINS_PCT_RF_MAX, "B7f", Nothing))
            ' Two different B19A maxima (TRANSPAL and TRANSAL) both take PBP_B10B_COINS_PCT_MAX as
            ' their second argument. The same section value therefore sits in two entries of
            ' Fields_NMC.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_TRANSPAL_MAX, v.PBP_B10B_COINS_PCT_MAX, "B10b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_TRANSAL_MAX, v.PBP_B10B_COINS_PCT_MAX, "B10b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ACUPUNC_MAX, v.PBP_B13A_COINS_PCT_MAX, "B13a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OTC_MAX, v.PBP_B13B_COINS_PCT_MAX, "B13b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_MEAL_MAX, v.PBP_B13C_COINS_PCT_MAX, "B13c", Nothing))
            ' NMC_OTHER1, 2 and 3 map to B13d, B13e and B13f in that order. Keep the numbering and
            ' the letter in step when editing any of these three lines.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_NMC_OTHER1_MAX, v.PBP_B13D_COINS_PCT_MAX, "B13d", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_NMC_OTHER2_MAX, v.PBP_B13E_COINS_PCT_MAX, "B13e", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_NMC_OTHER3_MAX, v.PBP_B13F_COINS_PCT_MAX, "B13f", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_APE_MAX, v.PBP_B14B_COINS_PCT_RPE_MAX, "B14b", Nothing))
            ' The B14c run here has 23 entries, and each has its own B14c field as the second
            ' argument. The deductible blocks below instead point many B19A fields at one shared
            ' B14C field.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_HEALTH_MAX, v.PBP_B14C_COINS_PCT_MAX_HEC, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_NUTRITION_MAX, v.PBP_B14C_COINS_PCT_MAX_NTB, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ASSTCC_MAX, v.PBP_B14C_COINS_PCT_MAX_SC, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_FITNESS_MAX, v.PBP_B14C_COINS_PCT_MAX_MHC, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_EDM_MAX, v.PBP_B14C_COINS_PCT_MAX_EDM, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_TS_MAX, v.PBP_B14C_COINS_PCT_MAX_TM, "B14c", Nothing))
            ' PBP_B19A_COINS_RAT_MAX is the first argument of two consecutive entries, paired with
            ' the WP and NH variants of the B14c field. One B19A value thus appears in two pairs.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_RAT_MAX, v.PBP_B14C_COINS_PCT_MAX_RAT_WP, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_RAT_MAX, v.PBP_B14C_COINS_PCT_MAX_RAT_NH, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_BSD_MAX, v.PBP_B14C_COINS_PCT_MAX_BSD, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_CS_MAX, v.PBP_B14C_COINS_PCT_MAX_CS, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_IHSA_MAX, v.PBP_B14C_COINS_PCT_MAX_ISA, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_PERS_MAX, v.PBP_B14C_COINS_PCT_MAX_PRS, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_MNT_MAX, v.PBP_B14C_COINS_PCT_MAX_MNT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_POSTDIS_MAX, v.PBP_B14C_COINS_PCT_MAX_IMR, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_READMIS_MAX, v.PBP_B14C_COINS_PCT_MAX_RP, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_WIGS_MAX, v.PBP_B14C_COINS_PCT_MAX_WIG, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_WEIGHT_MAX, v.PBP_B14C_COINS_PCT_MAX_WM, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_AT_MAX, v.PBP_B14C_COINS_PCT_MAX_AT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_MASSG_MAX, v.PBP_B14C_COINS_PCT_MAX_THMG, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ADULT_MAX, v.PBP_B14C_COINS_PCT_MAX_ADCS, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_HOMEP_MAX, v.PBP_B14C_COINS_PCT_MAX_HBPC, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_IHOME_MAX, v.PBP_B14C_COINS_PCT_MAX_IHSS, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_CAREG_MAX, v.PBP_B14C_COINS_PCT_MAX_SCE, "B14c", Nothing))
            ' Only the eight B16a entries, four here and four in the COPAY branch, pass a fourth
            ' argument other than Nothing. It is a string of three field names joined by commas
            ' with no spaces. The first two names are the same for all four entries in a block,
            ' and the third is the name of that entry's own second field; here that is
            ' PBP_B16A_COINS_PCT_MAXOE, matching v.PBP_B16A_COINS_PCT_MAXOE.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ORALEXAM_MAX, v.PBP_B16A_COINS_PCT_MAXOE, "B16a", "PBP_B16A_COINS_CSERV_SC_POV,PBP_B16A_COINS_PCT_MAXOV,PBP_B16A_COINS_PCT_MAXOE"))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_CLEANING_MAX, v.PBP_B16A_COINS_PCT_MAXPC, "B16a", "PBP_B16A_COINS_CSERV_SC_POV,PBP_B16A_COINS_PCT_MAXOV,PBP_B16A_COINS_PCT_MAXPC"))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_FLOURIDE_MAX, v.PBP_B16A_COINS_PCT_MAXFT, "B16a", "PBP_B16A_COINS_CSERV_SC_POV,PBP_B16A_COINS_PCT_MAXOV,PBP_B16A_COINS_PCT_MAXFT"))
            ' The field names in the fourth argument are string literals, not member references.
            ' Renaming a v member leaves these strings unchanged, so they must be edited by hand
            ' to keep the third name equal to the second argument's member name.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DENTALXRAY_MAX, v.PBP_B16A_COINS_PCT_MAXDX, "B16a", "PBP_B16A_COINS_CSERV_SC_POV,PBP_B16A_COINS_PCT_MAXOV,PBP_B16A_COINS_PCT_MAXDX"))
            ' Seven B16b entries follow, each with a distinct B19A maximum and a distinct B16b
            ' field and with Nothing as the fourth argument. Only B16a carries the comma-separated
            ' list.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_NONROUTINE_MAX, v.PBP_B16B_COINS_PCT_ES_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_DIAGANOSTIC_MAX, v.PBP_B16B_COINS_PCT_DS_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_RESTORATIVE_MAX, v.PBP_B16B_COINS_PCT_RS_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ENDODONTICS_MAX, v.PBP_B16B_COINS_PCT_END_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_PERIODONTIC_MAX, v.PBP_B16B_COINS_PCT_PERI_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_EXTRACTION_MAX, v.PBP_B16B_COINS_PCT_EXT_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OTHERDENTAL_MAX, v.PBP_B16B_COINS_PCT_POO_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ROUTINEEYE_MAX, v.PBP_B17A_COINS_PCT_REX_MAX, "B17a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_OTH_EYE_MAX, v.PBP_B17A_COINS_PCT_OTHER_MAX, "B17a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_CL_MAX, v.PBP_B17B_COINS_PCT_CL_MAX, "B17b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_EGLF_MAX, v.PBP_B17B_COINS_PCT_EGS_MAX, "B17b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_EGL_MAX, v.PBP_B17B_COINS_PCT_EGL_MAX, "B17b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_EGF_MAX, v.PBP_B17B_COINS_PCT_EGF_MAX, "B17b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_UPGRADES_MAX, v.PBP_B17B_COINS_PCT_UPG_MAX, "B17b", Nothing))
            ' The COINS NMC block ends with two B18a entries and four B18b entries, one per B19A
            ' hearing maximum. The COPAY block has more B18b entries because some B19A maxima
            ' there are paired twice.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_ROUTINEHEAR_MAX, v.PBP_B18A_COINS_PCT_MAX_RHT, "B18a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_FITEVAL_MAX, v.PBP_B18A_COINS_PCT_MAX_FHA, "B18a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_HEARINGAT_MAX, v.PBP_B18B_COINS_PCT_AT_MAX, "B18b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_HEARINGIE_MAX, v.PBP_B18B_COINS_PCT_IE_MAX, "B18b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_HEARINGOE_MAX, v.PBP_B18B_COINS_PCT_OE_MAX, "B18b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COINS_HEARINGOTE_MAX, v.PBP_B18B_COINS_PCT_OTE_MAX, "B18b", Nothing))

        ElseIf inB19aTypeFields = "COPAY" Then

            'MC Copay

            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_CRS_MAX, v.PBP_B3_COPAY_AMT_MC_MAX_CRS, "B3", Nothing))
            ' The MC COPAY block follows the MC COINS block entry for entry and in the same order,
            ' with COPAY B19A maxima and AMT-style section fields in place of COINS and PCT ones.
            ' A "COPAY" call on two empty lists ends with 52 entries in Fields_MC and 68 in
            ' Fields_NMC.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ICRS_MAX, v.PBP_B3_COPAY_AMT_MC_MAX_ICRS, "B3", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_PRS_MAX, v.PBP_B3_COPAY_AMT_MC_MAX_PRS, "B3", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_SETPAD_MAX, v.PBP_B3_COPAY_AMT_MC_MAX_SETPAD, "B3", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_EMERG_MAX, v.PBP_B4A_COPAY_AMT_MC_MAX, "B4a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_URGENT_MAX, v.PBP_B4B_COPAY_AMT_MC_MAX, "B4b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_PARTIAL_MAX, v.PBP_B5_COPAY_MCIA_AMT_MAX, "B5", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HOME_MAX, v.PBP_B6_COPAY_MC_AMT_MAX, "B6", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_PRIMARY_MAX, v.PBP_B7A_COPAY_AMT_MC_MAX, "B7a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_CHIRO_MAX, v.PBP_B7B_COPAY_MC_AMT_MAX, "B7b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OCCUP_MAX, v.PBP_B7C_COPAY_MC_AMT_MAX, "B7c", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_SPECIAL_MAX, v.PBP_B7D_COPAY_AMT_MC_MAX, "B7d", Nothing))
            ' As in the COINS block, B7e gets two entries. Here the section fields end in MAXAMT
            ' rather than MAXPCT, and the B19A side uses the COPAY versions of ISMSS and GSMSS.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ISMSS_MAX, v.PBP_B7E_COPAY_MCIS_MAXAMT, "B7e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_GSMSS_MAX, v.PBP_B7E_COPAY_MCGS_MAXAMT, "B7e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_POD_MAX, v.PBP_B7F_COPAY_MC_AMT_MAX, "B7f", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OHCP_MAX, v.PBP_B7G_COPAY_MC_MAX_AMT, "B7g", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ISPS_MAX, v.PBP_B7H_COPAY_MCIS_MAXAMT, "B7h", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_GSPS_MAX, v.PBP_B7H_COPAY_MCGS_MAXAMT, "B7h", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_PTSLPS_MAX, v.PBP_B7I_COPAY_MC_AMT_MAX, "B7i", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_TELE_MAX, v.PBP_B7J_COPAY_MC_AMT_MAX, "B7j", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OTS_MAX, v.PBP_B7K_COPAY_MC_MAX_AMT, "B7k", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DIAG_MAX, v.PBP_B8A_COPAY_MAX_DMC_AMT, "B8a", Nothing))
            ' The lab field puts LAB before COPAY, unlike the DMC field on the line above. Second
            ' arguments follow no single naming order, so each must be checked against the v
            ' member actually meant.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_LAB_MAX, v.PBP_B8A_LAB_COPAY_AMT_MAX, "B8a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DRS_MAX, v.PBP_B8B_COPAY_AMT_DRS_MAX, "B8b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_TRS_MAX, v.PBP_B8B_COPAY_AMT_TMC_MAX, "B8b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_XRAY_MAX, v.PBP_B8B_COPAY_MC_AMT_MAX, "B8b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OHS_MAX, v.PBP_B9A_COPAY_OHS_AMT_MAX, "B9a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OBSSERV_MAX, v.PBP_B9A_COPAY_OBS_AMT_MAX, "B9a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ASC_MAX, v.PBP_B9B_COPAY_MC_AMT_MAX, "B9b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OSA_MAX, v.PBP_B9C_COPAY_MCIS_MAXAMT, "B9c", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OSA2_MAX, v.PBP_B9C_COPAY_MCGS_MAXAMT, "B9c", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OBS_MAX, v.PBP_B9D_COPAY_MC_AMT_MAX, "B9d", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_AMB_MAX, v.PBP_B10A_COPAY_GAS_AMT_MAX, "B10a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_AIRAMB_MAX, v.PBP_B10A_COPAY_AAS_AMT_MAX, "B10a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DME_MAX, v.PBP_B11A_COPAY_MCMAX_AMT, "B11a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_PROS_MAX, v.PBP_B11B_COPAY_MCMAX_AMT, "B11b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_MEDICAL_MAX, v.PBP_B11B_COPAY_MCMS_MAX_AMT, "B11b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DIABSUP_MAX, v.PBP_B11C_COPAY_MCMAX_AMT, "B11c", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DIABT_MAX, v.PBP_B11C_COPAY_DTSI_MCMAX_AMT, "B11c", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DIAL_MAX, v.PBP_B12_COPAY_MC_MAX_AMT, "B12", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_KDES_MAX, v.PBP_B14D_COPAY_MC_MAX_AMT, "B14d", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_GLAUC_MAX, v.PBP_B14E_COPAY_AMT_MAX_GLAUC, "B14e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DIABSMT_MAX, v.PBP_B14E_COPAY_AMT_MAX_DIAB, "B14e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_BAR_MAX, v.PBP_B14E_COPAY_AMT_MAX_BAR, "B14e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DRE_MAX, v.PBP_B14E_COPAY_AMT_MAX_DRE, "B14e", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_EKG_MAX, v.PBP_B14E_COPAY_AMT_MAX_EKG, "B14e", Nothing))

            ' As with COINS, B15 is fed by MRX_B-prefixed fields, the chemotherapy amount and the
            ' general amount, and both carry the label "B15".
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_CHEMODRUGS_MAX, v.MRX_B_CHEMO_COPAY_AMT_MAX, "B15", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OTHBDRUGS_MAX, v.MRX_B_COPAY_MAX_AMT, "B15", Nothing))

            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DENTAL_MAX, v.PBP_B16B_COPAY_AMT_MC_MAX, "B16b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_EYEEXAM_MAX, v.PBP_B17A_COPAY_AMT_MC_MAX, "B17a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_EYEWEAR_MAX, v.PBP_B17B_COPAY_AMT_MC_MAX, "B17b", Nothing))
            ' This is the last MC COPAY entry, the B18a hearing pair. It closes the 52-entry
            ' sequence that matches the COINS MC block position for position.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HEAR_MAX, v.PBP_B18A_MED_COPAY_AMT_MAX, "B18a", Nothing))

            'NMC copay
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ACRS_MAX, v.PBP_B3_COPAY_AMT_MAX_CRS, "B3", Nothing))
            ' The NMC COPAY block keeps the NMC COINS order. It ends up three entries longer (68
            ' against 65) because the IE, OE and OTE hearing maxima near the end are each paired
            ' twice.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_AICRS_MAX, v.PBP_B3_COPAY_AMT_MAX_ICRS, "B3", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_APRS_MAX, v.PBP_B3_COPAY_AMT_MAX_PRS, "B3", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_WEC_MAX, v.PBP_B4C_COPAY_AMT_WEC_MAX, "B4c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_WUC_MAX, v.PBP_B4C_COPAY_AMT_WUC_MAX, "B4c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_WET_MAX, v.PBP_B4C_COPAY_AMT_WET_MAX, "B4c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_CHIRO_RC_MAX, v.PBP_B7B_COPAY_RC_AMT_MAX, "B7b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_CHIRO_OTH_MAX, v.PBP_B7B_COPAY_OTHER_AMT_MAX, "B7b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_PODRT_MAX, v.PBP_B7F_COPAY_RF_AMT_MAX, "B7f", Nothing))
            ' TRANSPAL here and TRANSAL on the next line share PBP_B10B_COPAY_AMT_MAX as their
            ' second argument, exactly as in the COINS block.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_TRANSPAL_MAX, v.PBP_B10B_COPAY_AMT_MAX, "B10b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_TRANSAL_MAX, v.PBP_B10B_COPAY_AMT_MAX, "B10b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ACUPUNC_MAX, v.PBP_B13A_COPAY_AMT_MAX, "B13a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OTC_MAX, v.PBP_B13B_COPAY_AMT_MAX, "B13b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_MEAL_MAX, v.PBP_B13C_COPAY_AMT_MAX, "B13c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_NMC_OTHER1_MAX, v.PBP_B13D_COPAY_AMT_MAX, "B13d", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_NMC_OTHER2_MAX, v.PBP_B13E_COPAY_AMT_MAX, "B13e", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_NMC_OTHER3_MAX, v.PBP_B13F_COPAY_AMT_MAX, "B13f", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_APE_MAX, v.PBP_B14B_COPAY_AMT_RPE_MAX, "B14b", Nothing))
            ' Most B14c copay fields here put the code before MAX_AMT (HEC_MAX_AMT). From MASSG
            ' onward the order flips to MAX_AMT_THMG and similar, so field names cannot be built
            ' from a single pattern.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HEALTH_MAX, v.PBP_B14C_COPAY_HEC_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_NUTRITION_MAX, v.PBP_B14C_COPAY_NTB_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ASSTCC_MAX, v.PBP_B14C_COPAY_SC_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_FITNESS_MAX, v.PBP_B14C_COPAY_MHC_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_EDM_MAX, v.PBP_B14C_COPAY_EDM_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_TS_MAX, v.PBP_B14C_COPAY_TM_MAX_AMT, "B14c", Nothing))
            ' PBP_B19A_COPAY_RAT_MAX is again the first argument of two consecutive entries,
            ' against the WP and NH variants.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_RAT_MAX, v.PBP_B14C_COPAY_RAT_WP_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_RAT_MAX, v.PBP_B14C_COPAY_RAT_NH_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_BSD_MAX, v.PBP_B14C_COPAY_BSD_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_CS_MAX, v.PBP_B14C_COPAY_CS_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_IHSA_MAX, v.PBP_B14C_COPAY_ISA_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_PERS_MAX, v.PBP_B14C_COPAY_PRS_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_MNT_MAX, v.PBP_B14C_COPAY_MNT_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_POSTDIS_MAX, v.PBP_B14C_COPAY_IMR_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_READMIS_MAX, v.PBP_B14C_COPAY_RP_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_WIGS_MAX, v.PBP_B14C_COPAY_WIG_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_WEIGHT_MAX, v.PBP_B14C_COPAY_WM_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_AT_MAX, v.PBP_B14C_COPAY_AT_MAX_AMT, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_MASSG_MAX, v.PBP_B14C_COPAY_MAX_AMT_THMG, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ADULT_MAX, v.PBP_B14C_COPAY_MAX_AMT_ADCS, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HOMEP_MAX, v.PBP_B14C_COPAY_MAX_AMT_HBPC, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_IHOME_MAX, v.PBP_B14C_COPAY_MAX_AMT_IHSS, "B14c", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_CAREG_MAX, v.PBP_B14C_COPAY_MAX_AMT_SCE, "B14c", Nothing))
            ' These four B16a copay entries carry the comma-separated name list. The first two
            ' names, CSERV_SC_POV and AMT_OVMAX, are shared, and the third matches each entry's
            ' own second field, such as PBP_B16A_COPAY_AMT_OEMAX on this line.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ORALEXAM_MAX, v.PBP_B16A_COPAY_AMT_OEMAX, "B16a", "PBP_B16A_COPAY_CSERV_SC_POV,PBP_B16A_COPAY_AMT_OVMAX,PBP_B16A_COPAY_AMT_OEMAX"))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_CLEANING_MAX, v.PBP_B16A_COPAY_AMT_PCMAX, "B16a", "PBP_B16A_COPAY_CSERV_SC_POV,PBP_B16A_COPAY_AMT_OVMAX,PBP_B16A_COPAY_AMT_PCMAX"))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_FLOURIDE_MAX, v.PBP_B16A_COPAY_AMT_FTMAX, "B16a", "PBP_B16A_COPAY_CSERV_SC_POV,PBP_B16A_COPAY_AMT_OVMAX,PBP_B16A_COPAY_AMT_FTMAX"))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DENTALXRAY_MAX, v.PBP_B16A_COPAY_AMT_DXMAX, "B16a", "PBP_B16A_COPAY_CSERV_SC_POV,PBP_B16A_COPAY_AMT_OVMAX,PBP_B16A_COPAY_AMT_DXMAX"))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_NONROUTINE_MAX, v.PBP_B16B_COPAY_AMT_ES_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_DIAGANOSTIC_MAX, v.PBP_B16B_COPAY_AMT_DS_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_RESTORATIVE_MAX, v.PBP_B16B_COPAY_AMT_RS_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ENDODONTICS_MAX, v.PBP_B16B_COPAY_AMT_END_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_PERIODONTIC_MAX, v.PBP_B16B_COPAY_AMT_PERI_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_EXTRACTION_MAX, v.PBP_B16B_COPAY_AMT_EXT_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OTHERDENTAL_MAX, v.PBP_B16B_COPAY_AMT_POO_MAX, "B16b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ROUTINEEYE_MAX, v.PBP_B17A_COPAY_AMT_REX_MAX, "B17a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_OTH_EYE_MAX, v.PBP_B17A_COPAY_AMT_OTHER_MAX, "B17a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_CL_MAX, v.PBP_B17B_COPAY_AMT_CL_MAX, "B17b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_EGLF_MAX, v.PBP_B17B_COPAY_AMT_EGS_MAX, "B17b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_EGL_MAX, v.PBP_B17B_COPAY_AMT_EGL_MAX, "B17b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_EGF_MAX, v.PBP_B17B_COPAY_AMT_EGF_MAX, "B17b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_UPGRADES_MAX, v.PBP_B17B_COPAY_AMT_UPG_MAX, "B17b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_ROUTINEHEAR_MAX, v.PBP_B18A_COPAY_AMT_MAX_RHT, "B18a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_FITEVAL_MAX, v.PBP_B18A_COPAY_AMT_MAX_FHA, "B18a", Nothing))
            ' B18b hearing copays differ from COINS here. AT has one entry, while IE, OE and OTE
            ' each appear twice, paired with the PER and P2 variants of their section field.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HEARINGAT_MAX, v.PBP_B18B_COPAY_AT_MAX_AMT, "B18b", Nothing))
            ' This entry and the next share PBP_B19A_COPAY_HEARINGIE_MAX as first argument. The OE
            ' and OTE lines below repeat the same two-entry pattern.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HEARINGIE_MAX, v.PBP_B18B_COPAY_AMT_PER_IE_MAX, "B18b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HEARINGIE_MAX, v.PBP_B18B_COPAY_AMT_P2_IE_MAX, "B18b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HEARINGOE_MAX, v.PBP_B18B_COPAY_AMT_PER_OE_MAX, "B18b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HEARINGOE_MAX, v.PBP_B18B_COPAY_AMT_P2_OE_MAX, "B18b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HEARINGOTE_MAX, v.PBP_B18B_COPAY_AMT_PER_OTE_MAX, "B18b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_COPAY_HEARINGOTE_MAX, v.PBP_B18B_COPAY_AMT_P2_OTE_MAX, "B18b", Nothing))

        ElseIf inB19aTypeFields.Contains("DEDUCT") Then

            ' This branch is entered when the key merely contains DEDUCT, since String.Contains is
            ' an ordinal, case-sensitive test. Only the two exact keys below add anything. Any
            ' other key containing DEDUCT, such as "DEDUCT_X", enters here, matches neither inner
            ' test and adds nothing, and the remaining outer ElseIf tests are not tried. A new
            ' deductible key therefore has to be handled inside this inner If.
            If inB19aTypeFields = "DEDUCT_SectionB" Then

                'MC Deductible (Section B)

                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHA_AMT, v.PBP_B1A_DED_AMT_T1, "B1a", Nothing))
                ' "DEDUCT_SectionB" fills only Fields_MC, 80 entries when it starts empty, and
                ' never touches Fields_NMC. PBP_B19A_DEDUCT_IHA_AMT is the first argument of three
                ' entries, paired with the T1, T2 and T3 B1a deductible fields.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHA_AMT, v.PBP_B1A_DED_AMT_T2, "B1a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHA_AMT, v.PBP_B1A_DED_AMT_T3, "B1a", Nothing))
                ' IHP and SNF repeat the three-tier pattern: one B19A amount against the T1, T2
                ' and T3 fields of B1b, then of B2.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHP_AMT, v.PBP_B1B_DED_AMT_T1, "B1b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHP_AMT, v.PBP_B1B_DED_AMT_T2, "B1b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHP_AMT, v.PBP_B1B_DED_AMT_T3, "B1b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_SNF_AMT, v.PBP_B2_DED_AMT_T1, "B2", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_SNF_AMT, v.PBP_B2_DED_AMT_T2, "B2", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_SNF_AMT, v.PBP_B2_DED_AMT_T3, "B2", Nothing))
                ' From B3 onward, most sections have one deductible field, so each B19A amount
                ' gets a single entry. Exceptions are B9a and B10a with two each, and B14c and
                ' B14e below.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_CPRS_AMT, v.PBP_B3_DED_AMT, "B3", Nothing))
                ' The label here is "B4" although the second field is the B4C deductible. The
                ' label string is chosen per line and does not have to match the field's section
                ' letter.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_WEUC_AMT, v.PBP_B4C_DED_AMT, "B4", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PH_AMT, v.PBP_B5_DED_AMT, "B5", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HHS_AMT, v.PBP_B6_DED_AMT, "B6", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PCPS_AMT, v.PBP_B7A_DED_AMT, "B7a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_CHIRO_AMT, v.PBP_B7B_DED_AMT, "B7b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OCCUP_AMT, v.PBP_B7C_DED_AMT, "B7c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PSS_AMT, v.PBP_B7D_DED_AMT, "B7d", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_MHSS_AMT, v.PBP_B7E_DED_AMT, "B7e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_POD_AMT, v.PBP_B7F_DED_AMT, "B7f", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OHCP_AMT, v.PBP_B7G_DED_AMT, "B7g", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PSYCH_AMT, v.PBP_B7H_DED_AMT, "B7h", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PTSLPS_AMT, v.PBP_B7I_DED_AMT, "B7i", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_TELE_AMT, v.PBP_B7J_DED_AMT, "B7j", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTS_AMT, v.PBP_B7K_DED_AMT, "B7k", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DIAG_AMT, v.PBP_B8A_DED_AMT, "B8a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OUTDIAG_AMT, v.PBP_B8B_DED_AMT, "B8b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OHS_AMT, v.PBP_B9A_DED_OHS_AMT, "B9a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OBSSERV_AMT, v.PBP_B9A_DED_OBS_AMT, "B9a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_ASC_AMT, v.PBP_B9B_DED_AMT, "B9b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OSA_AMT, v.PBP_B9C_DED_AMT, "B9c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OBS_AMT, v.PBP_B9D_DED_AMT, "B9d", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_AMB_AMT, v.PBP_B10A_DED_GAS_AMT, "B10a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_AIRAMB_AMT, v.PBP_B10A_DED_AAS_AMT, "B10a", Nothing))
                ' B10b appears in Fields_MC for deductibles, although the COINS and COPAY branches
                ' put B10b only in Fields_NMC. List membership differs by branch for the same
                ' section.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_TRANS_AMT, v.PBP_B10B_DED_AMT, "B10b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DME_AMT, v.PBP_B11A_DED_AMT, "B11a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PROS_AMT, v.PBP_B11B_DED_AMT, "B11b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DIAB_AMT, v.PBP_B11C_DED_AMT, "B11c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DIALYSIS_AMT, v.PBP_B12_DED_AMT, "B12", Nothing))
                ' B13a to B13f also go into Fields_MC for deductibles, whereas the COINS and COPAY
                ' branches list them only under Fields_NMC.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_ACUPUNC_AMT, v.PBP_B13A_DED_AMT, "B13a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTC_AMT, v.PBP_B13B_DED_AMT, "B13b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_MEAL_AMT, v.PBP_B13C_DED_AMT, "B13c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTHER1_AMT, v.PBP_B13D_DED_AMT, "B13d", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTHER2_AMT, v.PBP_B13E_DED_AMT, "B13e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTHER3_AMT, v.PBP_B13F_DED_AMT, "B13f", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_APE_AMT, v.PBP_B14B_DED_AMT, "B14b", Nothing))
                ' The 22 entries from here through CAREG all use PBP_B14C_DED_AMT as their second
                ' argument. One B14c deductible value is thus paired with 22 different B19A
                ' amounts.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HEALTH_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_NUTRITION_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_ASSTCC_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_FITNESS_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EDM_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_TS_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_RAT_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_BSD_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_CS_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHSA_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PERS_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_MNT_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PDIMR_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_RAP_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_WIGS_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_WMP_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_AT_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_MASSG_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_ADULT_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HOMEP_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHOME_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_CAREG_AMT, v.PBP_B14C_DED_AMT, "B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_KDES_AMT, v.PBP_B14D_DED_AMT, "B14d", Nothing))
                ' B14e uses a separate deductible field per service (GLAUC, DIAB, BAR, DRE, EKG),
                ' so each of the five B19A amounts has its own pair, unlike the shared B14c field
                ' above.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_GLAUC_AMT, v.PBP_B14E_DED_AMT_GLAUC, "B14e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DSMT_AMT, v.PBP_B14E_DED_AMT_DIAB, "B14e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_BAR_AMT, v.PBP_B14E_DED_AMT_BAR, "B14e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DRE_AMT, v.PBP_B14E_DED_AMT_DRE, "B14e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EKG_AMT, v.PBP_B14E_DED_AMT_EKG, "B14e", Nothing))
                ' The B15 deductible pair takes v.MRX_B_DED_AMT as its second field, matching the
                ' MRX_B prefix used for B15 in the COINS and COPAY branches.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PARTB_AMT, v.MRX_B_DED_AMT, "B15", Nothing))
                ' Dental, eye and hearing deductibles get one entry per subsection (B16a, B16b,
                ' B17a, B17b, B18a, B18b), each against that subsection's single deductible field.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PREVDENTAL_AMT, v.PBP_B16A_DED_AMT, "B16a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_COMPDENTAL_AMT, v.PBP_B16B_DED_AMT, "B16b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EYEEXAM_AMT, v.PBP_B17A_DED_AMT, "B17a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EYEWEAR_AMT, v.PBP_B17B_DED_AMT, "B17b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HEAREXAM_AMT, v.PBP_B18A_DED_AMT, "B18a", Nothing))
                ' This is the last DEDUCT_SectionB entry. After it the branch ends without
                ' touching Fields_NMC, so a caller that needs both lists must use the PPO key.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HEARAID_AMT, v.PBP_B18B_DED_AMT, "B18b", Nothing))

            ElseIf inB19aTypeFields = "DEDUCT_PPO" Then

                'MC Differential Deductible

                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHA_AMT, v.PBP_D_DIFF_DEDUCT_1A_T1_AMT, "the Section D differential deductible field for B1a", Nothing))
                ' "DEDUCT_PPO" pairs the same B19A deductible amounts with Section D fields and
                ' fills both lists: 73 entries in Fields_MC and 71 in Fields_NMC when both start
                ' empty. The label here is a full phrase rather than a short code such as "B1a".
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHA_AMT, v.PBP_D_DIFF_DEDUCT_1A_T2_AMT, "the Section D differential deductible field for B1a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHA_AMT, v.PBP_D_DIFF_DEDUCT_1A_T3_AMT, "the Section D deductible field for B1a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHP_AMT, v.PBP_D_DIFF_DEDUCT_1B_T1_AMT, "the Section D deductible field for B1b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHP_AMT, v.PBP_D_DIFF_DEDUCT_1B_T2_AMT, "the Section D deductible field for B1b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHP_AMT, v.PBP_D_DIFF_DEDUCT_1B_T3_AMT, "the Section D deductible field for B1b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_SNF_AMT, v.PBP_D_DIFF_DEDUCT_2_T1_AMT, "the Section D deductible field for B2", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_SNF_AMT, v.PBP_D_DIFF_DEDUCT_2_T2_AMT, "the Section D deductible field for B2", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_SNF_AMT, v.PBP_D_DIFF_DEDUCT_2_T3_AMT, "the Section D deductible field for B2", Nothing))
                ' From B3 on, each Section D differential field is numbered after its B section
                ' (3, 4C, 5, 6, 7A and so on), and each B19A amount gets one entry, as in the
                ' SectionB block.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_CPRS_AMT, v.PBP_D_DIFF_DEDUCT_3_AMT, "the Section D deductible field for B3", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_WEUC_AMT, v.PBP_D_DIFF_DEDUCT_4C_AMT, "the Section D deductible field for B4", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PH_AMT, v.PBP_D_DIFF_DEDUCT_5_AMT, "the Section D deductible field for B5", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HHS_AMT, v.PBP_D_DIFF_DEDUCT_6_AMT, "the Section D deductible field for B6", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PCPS_AMT, v.PBP_D_DIFF_DEDUCT_7A_AMT, "the Section D deductible field for B7a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_CHIRO_AMT, v.PBP_D_DIFF_DEDUCT_7B_AMT, "the Section D deductible field for B7b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OCCUP_AMT, v.PBP_D_DIFF_DEDUCT_7C_AMT, "the Section D deductible field for B7c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PSS_AMT, v.PBP_D_DIFF_DEDUCT_7D_AMT, "the Section D deductible field for B7d", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_MHSS_AMT, v.PBP_D_DIFF_DEDUCT_7E_AMT, "the Section D deductible field for B7e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_POD_AMT, v.PBP_D_DIFF_DEDUCT_7F_AMT, "the Section D deductible field for B7f", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OHCP_AMT, v.PBP_D_DIFF_DEDUCT_7G_AMT, "the Section D deductible field for B7g", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PSYCH_AMT, v.PBP_D_DIFF_DEDUCT_7H_AMT, "the Section D deductible field for B7h", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PTSLPS_AMT, v.PBP_D_DIFF_DEDUCT_7I_AMT, "the Section D deductible field for B7i", Nothing))
                ' Unlike the SectionB block, this block has no TELE or OTS entry, so DIAG follows
                ' PTSLPS directly. The SectionB entries for B7j and B7k have no counterpart in
                ' this list.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DIAG_AMT, v.PBP_D_DIFF_DEDUCT_8A_AMT, "the Section D deductible field for B8a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OUTDIAG_AMT, v.PBP_D_DIFF_DEDUCT_8B_AMT, "the Section D deductible field for B8b", Nothing))
                ' B9a is split into 9A1 and 9A2 Section D fields here, and the labels name "B9a1"
                ' and "B9a2" rather than plain "B9a".
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OHS_AMT, v.PBP_D_DIFF_DEDUCT_9A1_AMT, "the Section D deductible field for B9a1", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OBSSERV_AMT, v.PBP_D_DIFF_DEDUCT_9A2_AMT, "the Section D deductible field for B9a2", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_ASC_AMT, v.PBP_D_DIFF_DEDUCT_9B_AMT, "the Section D deductible field for B9b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OSA_AMT, v.PBP_D_DIFF_DEDUCT_9C_AMT, "the Section D deductible field for B9c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OBS_AMT, v.PBP_D_DIFF_DEDUCT_9D_AMT, "the Section D deductible field for B9d", Nothing))
                ' Ambulance amounts map to 10A1 and 10A2. The first label reads "B10a" and the
                ' second "B10a2".
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_AMB_AMT, v.PBP_D_DIFF_DEDUCT_10A1_AMT, "the Section D deductible field for B10a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_AIRAMB_AMT, v.PBP_D_DIFF_DEDUCT_10A2_AMT, "the Section D deductible field for B10a2", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_TRANS_AMT, v.PBP_D_DIFF_DEDUCT_10B_AMT, "the Section D deductible field for B10b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DME_AMT, v.PBP_D_DIFF_DEDUCT_11A_AMT, "the Section D deductible field for B11a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PROS_AMT, v.PBP_D_DIFF_DEDUCT_11B_AMT, "the Section D deductible field for B11b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DIAB_AMT, v.PBP_D_DIFF_DEDUCT_11C_AMT, "the Section D deductible field for B11c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DIALYSIS_AMT, v.PBP_D_DIFF_DEDUCT_12_AMT, "the Section D deductible field for B12", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_ACUPUNC_AMT, v.PBP_D_DIFF_DEDUCT_13A_AMT, "the Section D deductible field for B13a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTC_AMT, v.PBP_D_DIFF_DEDUCT_13B_AMT, "the Section D deductible field for B13b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_MEAL_AMT, v.PBP_D_DIFF_DEDUCT_13C_AMT, "the Section D deductible field for B13c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTHER1_AMT, v.PBP_D_DIFF_DEDUCT_13D_AMT, "the Section D deductible field for B13d", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTHER2_AMT, v.PBP_D_DIFF_DEDUCT_13E_AMT, "the Section D deductible field for B13e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTHER3_AMT, v.PBP_D_DIFF_DEDUCT_13F_AMT, "the Section D deductible field for B13f", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_APE_AMT, v.PBP_D_DIFF_DEDUCT_14B_AMT, "the Section D deductible field for B14b", Nothing))
                ' 17 B14c entries here share PBP_D_DIFF_DEDUCT_14C_AMT. The SectionB block's
                ' MASSG, ADULT, HOMEP, IHOME and CAREG entries have no counterpart here, which
                ' accounts for part of the gap between 80 and 73.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HEALTH_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_NUTRITION_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_ASSTCC_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_FITNESS_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EDM_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_TS_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_RAT_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_BSD_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_CS_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHSA_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PERS_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_MNT_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PDIMR_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_RAP_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_WIGS_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_WMP_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_AT_AMT, v.PBP_D_DIFF_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_KDES_AMT, v.PBP_D_DIFF_DEDUCT_14D_AMT, "the Section D deductible field for B14d", Nothing))
                ' B14e uses numbered Section D fields, 14E1 to 14E5, in the same service order as
                ' the named B14e fields in the SectionB block (GLAUC, DIAB, BAR, DRE, EKG).
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_GLAUC_AMT, v.PBP_D_DIFF_DEDUCT_14E1_AMT, "the Section D deductible field for B14e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DSMT_AMT, v.PBP_D_DIFF_DEDUCT_14E2_AMT, "the Section D deductible field for B14e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_BAR_AMT, v.PBP_D_DIFF_DEDUCT_14E3_AMT, "the Section D deductible field for B14e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DRE_AMT, v.PBP_D_DIFF_DEDUCT_14E4_AMT, "the Section D deductible field for B14e", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EKG_AMT, v.PBP_D_DIFF_DEDUCT_14E5_AMT, "the Section D deductible field for B14e", Nothing))
                ' In this block B15 pairs with a Section D field numbered 15, not an MRX_B member.
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PARTB_AMT, v.PBP_D_DIFF_DEDUCT_15_AMT, "the Section D deductible field for B15", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PREVDENTAL_AMT, v.PBP_D_DIFF_DEDUCT_16A_AMT, "the Section D deductible field for B16a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_COMPDENTAL_AMT, v.PBP_D_DIFF_DEDUCT_16B_AMT, "the Section D deductible field for B16b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EYEEXAM_AMT, v.PBP_D_DIFF_DEDUCT_17A_AMT, "the Section D deductible field for B17a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EYEWEAR_AMT, v.PBP_D_DIFF_DEDUCT_17B_AMT, "the Section D deductible field for B17b", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HEAREXAM_AMT, v.PBP_D_DIFF_DEDUCT_18A_AMT, "the Section D deductible field for B18a", Nothing))
                Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HEARAID_AMT, v.PBP_D_DIFF_DEDUCT_18B_AMT, "the Section D deductible field for B18b", Nothing))


                'NMC Deductible
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHA_AMT, v.PBP_D_DEDUCT_IHA_AMT, "the Section D deductible field for B1a", Nothing))
                ' Still inside DEDUCT_PPO. This and the next entry repeat the IHA first argument
                ' with v.NoVar as the second, so IHA appears three times as in Fields_MC, but only
                ' the first entry names a Section D field. Across the 71 NMC entries, 32 carry
                ' v.NoVar.
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHA_AMT, v.NoVar, "the Section D deductible field for B1a", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHA_AMT, v.NoVar, "the Section D deductible field for B1a", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHP_AMT, v.PBP_D_DEDUCT_IHP_AMT, "the Section D deductible field for B1b", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHP_AMT, v.NoVar, "the Section D deductible field for B1b", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHP_AMT, v.NoVar, "the Section D deductible field for B1b", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_SNF_AMT, v.PBP_D_DEDUCT_SNF_AMT, "the Section D deductible field for B2", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_SNF_AMT, v.NoVar, "the Section D deductible field for B2", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_SNF_AMT, v.NoVar, "the Section D deductible field for B2", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_CPRS_AMT, v.PBP_D_DEDUCT_CPRS_AMT, "the Section D deductible field for B3", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_WEUC_AMT, v.PBP_D_DEDUCT_WEUC_AMT, "the Section D deductible field for B4", Nothing))
                ' PH, HHS and PCPS all take v.NoVar here, and so do most of the B7 entries below
                ' except CHIRO and POD.
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PH_AMT, v.NoVar, "the Section D deductible field for B5", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HHS_AMT, v.NoVar, "the Section D deductible field for B6", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PCPS_AMT, v.NoVar, "the Section D deductible field for B7a", Nothing))
                ' CHIRO is one of the few B7 entries in this list with a real Section D deductible
                ' member as its second argument.
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_CHIRO_AMT, v.PBP_D_DEDUCT_CHIRO_AMT, "the Section D deductible field for B7b", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OCCUP_AMT, v.NoVar, "the Section D deductible field for B7c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PSS_AMT, v.NoVar, "the Section D deductible field for B7d", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_MHSS_AMT, v.NoVar, "the Section D deductible field for B7e", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_POD_AMT, v.PBP_D_DEDUCT_POD_AMT, "the Section D deductible field for B7f", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OHCP_AMT, v.NoVar, "the Section D deductible field for B7g", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PSYCH_AMT, v.NoVar, "the Section D deductible field for B7h", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PTSLPS_AMT, v.NoVar, "the Section D deductible field for B7i", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DIAG_AMT, v.NoVar, "the Section D deductible field for B8a", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OUTDIAG_AMT, v.NoVar, "the Section D deductible field for B8b", Nothing))
                ' The NMC list has no OBSSERV entry after OHS and no AIRAMB entry after AMB. When
                ' both lists start empty, the first 25 entries of the two lists share first
                ' arguments, but from index 25 the entries at the same index no longer match.
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OHS_AMT, v.NoVar, "the Section D deductible field for B9a", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_ASC_AMT, v.NoVar, "the Section D deductible field for B9b", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OSA_AMT, v.NoVar, "the Section D deductible field for B9c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OBS_AMT, v.PBP_D_DEDUCT_OBS_AMT, "the Section D deductible field for B9d", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_AMB_AMT, v.NoVar, "the Section D deductible field for B10a", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_TRANS_AMT, v.PBP_D_DEDUCT_TRANS_AMT, "the Section D deductible field for B10b", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DME_AMT, v.NoVar, "the Section D deductible field for B11a", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PROS_AMT, v.NoVar, "the Section D deductible field for B11b", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DIAB_AMT, v.NoVar, "the Section D deductible field for B11c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DIALYSIS_AMT, v.NoVar, "the Section D deductible field for B12", Nothing))
                ' B13a to B13f each have their own Section D deductible member here, so none of
                ' these six entries uses v.NoVar.
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_ACUPUNC_AMT, v.PBP_D_DEDUCT_ACUPUNC_AMT, "the Section D deductible field for B13a", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTC_AMT, v.PBP_D_DEDUCT_OTC_AMT, "the Section D deductible field for B13b", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_MEAL_AMT, v.PBP_D_DEDUCT_MEAL_AMT, "the Section D deductible field for B13c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTHER1_AMT, v.PBP_D_DEDUCT_OTHER1_AMT, "the Section D deductible field for B13d", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTHER2_AMT, v.PBP_D_DEDUCT_OTHER2_AMT, "the Section D deductible field for B13e", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_OTHER3_AMT, v.PBP_D_DEDUCT_OTHER3_AMT, "the Section D deductible field for B13f", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_APE_AMT, v.PBP_D_DEDUCT_APE_AMT, "the Section D deductible field for B14b", Nothing))
                ' 17 entries share PBP_D_DEDUCT_14C_AMT, the same set of B19A amounts as the 14C
                ' run in Fields_MC above, with this list's own 14C field.
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HEALTH_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_NUTRITION_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_ASSTCC_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_FITNESS_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EDM_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_TS_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_RAT_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_BSD_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_CS_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_IHSA_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PERS_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_MNT_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PDIMR_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_RAP_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_WIGS_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_WMP_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_AT_AMT, v.PBP_D_DEDUCT_14C_AMT, "the Section D deductible field for B14c", Nothing))
                ' B14d, the five B14e entries and B15 take v.NoVar, seven consecutive entries.
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_KDES_AMT, v.NoVar, "the Section D deductible field for B14d", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_GLAUC_AMT, v.NoVar, "the Section D deductible field for B14e", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DSMT_AMT, v.NoVar, "the Section D deductible field for B14e", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_BAR_AMT, v.NoVar, "the Section D deductible field for B14e", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_DRE_AMT, v.NoVar, "the Section D deductible field for B14e", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EKG_AMT, v.NoVar, "the Section D deductible field for B14e", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PARTB_AMT, v.NoVar, "the Section D deductible field for B15", Nothing))
                ' The last six entries, dental, eye and hearing, each have their own Section D
                ' deductible member. The NMC list ends here, and so does the DEDUCT branch.
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_PREVDENTAL_AMT, v.PBP_D_DEDUCT_PREVDENTAL_AMT, "the Section D deductible field for B16a", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_COMPDENTAL_AMT, v.PBP_D_DEDUCT_COMPDENTAL_AMT, "the Section D deductible field for B16b", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EYEEXAM_AMT, v.PBP_D_DEDUCT_EYEEXAM_AMT, "the Section D deductible field for B17a", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_EYEWEAR_AMT, v.PBP_D_DEDUCT_EYEWEAR_AMT, "the Section D deductible field for B17b", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HEAREXAM_AMT, v.PBP_D_DEDUCT_HEAREXAM_AMT, "the Section D deductible field for B18a", Nothing))
                Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B19A_DEDUCT_HEARAID_AMT, v.PBP_D_DEDUCT_HEARAID_AMT, "the Section D deductible field for B18b", Nothing))


            End If

        ElseIf inB19aTypeFields = "COINS_INP" Then

            'MC Inpatient Coins
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_MCS_PCT_T1, v.PBP_B1A_COINS_MCS_PCT_T1, "B1a", Nothing))
            ' In this branch and the five after it, each entry passes the same v member as both
            ' first and second argument, so these lists hold one field per entry rather than a
            ' pair of distinct fields. COINS_INP adds seven entries to each list.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_MCS_PCT_INT1_T1, v.PBP_B1A_COINS_MCS_PCT_INT1_T1, "B1a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_MCS_PCT_INT2_T1, v.PBP_B1A_COINS_MCS_PCT_INT2_T1, "B1a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_MCS_PCT_INT3_T1, v.PBP_B1A_COINS_MCS_PCT_INT3_T1, "B1a", Nothing))

            ' The three LRD interval entries follow the four MCS entries, T1 and then INT1 to
            ' INT3, all labelled "B1a".
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_LRD_PCT_INT1_T1, v.PBP_B1A_COINS_LRD_PCT_INT1_T1, "B1a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_LRD_PCT_INT2_T1, v.PBP_B1A_COINS_LRD_PCT_INT2_T1, "B1a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_LRD_PCT_INT3_T1, v.PBP_B1A_COINS_LRD_PCT_INT3_T1, "B1a", Nothing))

            'NMC Inpatient Coins
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_AD_PCT_INT1_T1, v.PBP_B1A_COINS_AD_PCT_INT1_T1, "B1a", Nothing))
            ' The NMC side starts with three AD interval entries and then four NMCS entries. It
            ' uses the same "B1a" label as the MC side, so the list, not the label, separates the
            ' two groups.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_AD_PCT_INT2_T1, v.PBP_B1A_COINS_AD_PCT_INT2_T1, "B1a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_AD_PCT_INT3_T1, v.PBP_B1A_COINS_AD_PCT_INT3_T1, "B1a", Nothing))

            ' The first NMCS entry has no interval suffix, and the next three carry INTRVL1 to
            ' INTRVL3, a different spelling from the INT1 to INT3 of the MCS and LRD fields.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_NMCS_PCT, v.PBP_B1A_COINS_NMCS_PCT, "B1a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_NMCS_PCT_INTRVL1, v.PBP_B1A_COINS_NMCS_PCT_INTRVL1, "B1a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_NMCS_PCT_INTRVL2, v.PBP_B1A_COINS_NMCS_PCT_INTRVL2, "B1a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COINS_NMCS_PCT_INTRVL3, v.PBP_B1A_COINS_NMCS_PCT_INTRVL3, "B1a", Nothing))

        ElseIf inB19aTypeFields = "COINS_PSYCH" Then

            'MC Psychiatric Coins
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_MCS_PCT_T1, v.PBP_B1B_COINS_MCS_PCT_T1, "B1b", Nothing))
            ' COINS_PSYCH repeats the COINS_INP layout for B1b: seven Fields_MC entries (MCS then
            ' LRD) and seven Fields_NMC entries (AD then NMCS), each passing one member twice.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_MCS_PCT_INT1_T1, v.PBP_B1B_COINS_MCS_PCT_INT1_T1, "B1b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_MCS_PCT_INT2_T1, v.PBP_B1B_COINS_MCS_PCT_INT2_T1, "B1b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_MCS_PCT_INT3_T1, v.PBP_B1B_COINS_MCS_PCT_INT3_T1, "B1b", Nothing))

            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_LRD_PCT_INT1_T1, v.PBP_B1B_COINS_LRD_PCT_INT1_T1, "B1b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_LRD_PCT_INT2_T1, v.PBP_B1B_COINS_LRD_PCT_INT2_T1, "B1b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_LRD_PCT_INT3_T1, v.PBP_B1B_COINS_LRD_PCT_INT3_T1, "B1b", Nothing))

            'NMC Psychiatric Coins
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_AD_PCT_INT1_T1, v.PBP_B1B_COINS_AD_PCT_INT1_T1, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_AD_PCT_INT2_T1, v.PBP_B1B_COINS_AD_PCT_INT2_T1, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_AD_PCT_INT3_T1, v.PBP_B1B_COINS_AD_PCT_INT3_T1, "B1b", Nothing))

            ' This B1b field is named PCT_NMCS, while the matching B1a field was NMCS_PCT. The
            ' interval fields below return to the NMCS_PCT_INTRVL order.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_PCT_NMCS, v.PBP_B1B_COINS_PCT_NMCS, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_NMCS_PCT_INTRVL1, v.PBP_B1B_COINS_NMCS_PCT_INTRVL1, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_NMCS_PCT_INTRVL2, v.PBP_B1B_COINS_NMCS_PCT_INTRVL2, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COINS_NMCS_PCT_INTRVL3, v.PBP_B1B_COINS_NMCS_PCT_INTRVL3, "B1b", Nothing))


        ElseIf inB19aTypeFields = "COINS_SNF" Then

            'MC SNF Coins
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COINS_MCS_PCT_T1, v.PBP_B2_COINS_MCS_PCT_T1, "B2", Nothing))
            ' COINS_SNF adds four MCS entries to Fields_MC and three AD entries to Fields_NMC,
            ' with no LRD or NMCS entries, all labelled "B2".
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COINS_MCS_PCT_INT1_T1, v.PBP_B2_COINS_MCS_PCT_INT1_T1, "B2", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COINS_MCS_PCT_INT2_T1, v.PBP_B2_COINS_MCS_PCT_INT2_T1, "B2", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COINS_MCS_PCT_INT3_T1, v.PBP_B2_COINS_MCS_PCT_INT3_T1, "B2", Nothing))

            'NMC SNF Coins
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COINS_AD_PCT_INT1_T1, v.PBP_B2_COINS_AD_PCT_INT1_T1, "B2", Nothing))
            ' These are the second and third AD interval entries for B2, completing the
            ' three-entry NMC side of COINS_SNF.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COINS_AD_PCT_INT2_T1, v.PBP_B2_COINS_AD_PCT_INT2_T1, "B2", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COINS_AD_PCT_INT3_T1, v.PBP_B2_COINS_AD_PCT_INT3_T1, "B2", Nothing))

        ElseIf inB19aTypeFields = "COPAY_INP" Then


            'MC Inpatient Copay
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_MCS_AMT_T1, v.PBP_B1A_COPAY_MCS_AMT_T1, "B1a", Nothing))
            ' COPAY_INP mirrors COINS_INP with AMT members. Fields_MC gets seven entries: the four
            ' MCS entries, then the three LRD intervals.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_MCS_AMT_INT1_T1, v.PBP_B1A_COPAY_MCS_AMT_INT1_T1, "B1a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_MCS_AMT_INT2_T1, v.PBP_B1A_COPAY_MCS_AMT_INT2_T1, "B1a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_MCS_AMT_INT3_T1, v.PBP_B1A_COPAY_MCS_AMT_INT3_T1, "B1a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_LRD_AMT_INT1_T1, v.PBP_B1A_COPAY_LRD_AMT_INT1_T1, "B1a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_LRD_AMT_INT2_T1, v.PBP_B1A_COPAY_LRD_AMT_INT2_T1, "B1a", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_LRD_AMT_INT3_T1, v.PBP_B1A_COPAY_LRD_AMT_INT3_T1, "B1a", Nothing))

            'NMC Inpatient Copay
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_AD_AMT_INT1_T1, v.PBP_B1A_COPAY_AD_AMT_INT1_T1, "B1a", Nothing))
            ' Fields_NMC gets nine entries for COPAY_INP: three AD intervals, four NMCS entries,
            ' then the two UP amounts.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_AD_AMT_INT2_T1, v.PBP_B1A_COPAY_AD_AMT_INT2_T1, "B1a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_AD_AMT_INT3_T1, v.PBP_B1A_COPAY_AD_AMT_INT3_T1, "B1a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_NMCS_AMT, v.PBP_B1A_COPAY_NMCS_AMT, "B1a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_NMCS_AMT_INTRVL1, v.PBP_B1A_COPAY_NMCS_AMT_INTRVL1, "B1a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_NMCS_AMT_INTRVL2, v.PBP_B1A_COPAY_NMCS_AMT_INTRVL2, "B1a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_NMCS_AMT_INTRVL3, v.PBP_B1A_COPAY_NMCS_AMT_INTRVL3, "B1a", Nothing))
            ' The UP_AMT_STAY and UP_AMT_DAY entries appear only in COPAY_INP. COPAY_PSYCH has no
            ' such entries, so its NMC side stops at seven.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_UP_AMT_STAY, v.PBP_B1A_COPAY_UP_AMT_STAY, "B1a", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1A_COPAY_UP_AMT_DAY, v.PBP_B1A_COPAY_UP_AMT_DAY, "B1a", Nothing))

        ElseIf inB19aTypeFields = "COPAY_PSYCH" Then

            'MC Psychiatric Copay
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_MCS_AMT_T1, v.PBP_B1B_COPAY_MCS_AMT_T1, "B1b", Nothing))
            ' COPAY_PSYCH gives B1b seven Fields_MC entries and seven Fields_NMC entries, in the
            ' same MCS, LRD, AD, NMCS order as COINS_PSYCH.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_MCS_AMT_INT1_T1, v.PBP_B1B_COPAY_MCS_AMT_INT1_T1, "B1b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_MCS_AMT_INT2_T1, v.PBP_B1B_COPAY_MCS_AMT_INT2_T1, "B1b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_MCS_AMT_INT3_T1, v.PBP_B1B_COPAY_MCS_AMT_INT3_T1, "B1b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_LRD_AMT_INT1_T1, v.PBP_B1B_COPAY_LRD_AMT_INT1_T1, "B1b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_LRD_AMT_INT2_T1, v.PBP_B1B_COPAY_LRD_AMT_INT2_T1, "B1b", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_LRD_AMT_INT3_T1, v.PBP_B1B_COPAY_LRD_AMT_INT3_T1, "B1b", Nothing))

            'NMC Psychiatric Copay
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_AD_AMT_INT1_T1, v.PBP_B1B_COPAY_AD_AMT_INT1_T1, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_AD_AMT_INT2_T1, v.PBP_B1B_COPAY_AD_AMT_INT2_T1, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_AD_AMT_INT3_T1, v.PBP_B1B_COPAY_AD_AMT_INT3_T1, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_NMCS_AMT, v.PBP_B1B_COPAY_NMCS_AMT, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_NMCS_AMT_INTRVL1, v.PBP_B1B_COPAY_NMCS_AMT_INTRVL1, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_NMCS_AMT_INTRVL2, v.PBP_B1B_COPAY_NMCS_AMT_INTRVL2, "B1b", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B1B_COPAY_NMCS_AMT_INTRVL3, v.PBP_B1B_COPAY_NMCS_AMT_INTRVL3, "B1b", Nothing))

        ElseIf inB19aTypeFields = "COPAY_SNF" Then

            'MC SNF Copay
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COPAY_MCS_AMT_T1, v.PBP_B2_COPAY_MCS_AMT_T1, "B2", Nothing))
            ' COPAY_SNF adds four MCS entries to Fields_MC and, below, three AD entries to
            ' Fields_NMC, matching the COINS_SNF counts.
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COPAY_MCS_AMT_INT1_T1, v.PBP_B2_COPAY_MCS_AMT_INT1_T1, "B2", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COPAY_MCS_AMT_INT2_T1, v.PBP_B2_COPAY_MCS_AMT_INT2_T1, "B2", Nothing))
            Fields_MC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COPAY_MCS_AMT_INT3_T1, v.PBP_B2_COPAY_MCS_AMT_INT3_T1, "B2", Nothing))

            'NMC SNF Copay
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COPAY_AD_AMT_INT1_T1, v.PBP_B2_COPAY_AD_AMT_INT1_T1, "B2", Nothing))
            ' This is the last branch. A key that matched none of the tests above reaches End If
            ' having added nothing, and both lists keep their prior contents.
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COPAY_AD_AMT_INT2_T1, v.PBP_B2_COPAY_AD_AMT_INT2_T1, "B2", Nothing))
            Fields_NMC.Add(New basValidateStructures.VBIDCostShare(v.PBP_B2_COPAY_AD_AMT_INT3_T1, v.PBP_B2_COPAY_AD_AMT_INT3_T1, "B2", Nothing))

        End If

    End Sub


End Module
