''' <summary>
''' This is a simple lookup for Bible benefit category IDs and Titles. Each addition
''' consists of an Enum name, an ID number, and the Title. The enum list is broken
''' into 4 parts, each part part corresponds to info found in each benefit part of PBP
''' </summary>
''' <remarks>When a new category is added to the Bible, it is necessary to add to this list</remarks>
Public Module basCategoryLookup

    ''' <summary>
    ''' Because this is a Structure, each dictionary read hands back a copy. Changing a field on a
    ''' looked-up value never updates the table, so every entry's text has to be set in the
    ''' initializer below.
    ''' </summary>
    Private Structure CategoryLook
        ''' <summary>
        ''' The category code as shown to users. It is the enum name without its leading "B", with
        ''' "_" turned back into "-" (B2_1 gives "2-1"). POS and VT are the exceptions and use their
        ''' names unchanged.
        ''' </summary>
        Public ID As String
        Public Title As String
        ''' <summary>
        ''' Only six entries set this: B3_1, B3_2, B3_3, B3_4, B7c and B7f. For every other category
        ''' it stays Nothing, and the NMCTitle function passes that Nothing straight to the caller.
        ''' </summary>
        Public NMCTitle As String
    End Structure

    ''' <summary>
    ''' No member is given an explicit value, so each one's number is its position counting from
    ''' None = 0 (B1a = 1, B1a1 = 2, B1b = 5 and so on). Inserting a member shifts the numbers of
    ''' everything after it. Member names have to match the ID codes (with "-" written as "_") for
    ''' ToEnum to find them from a code string.
    ''' </summary>
    Public Enum c
        ''' <summary>
        ''' Value 0, which is the default for any c variable, and also what ToEnum returns when
        ''' parsing fails. It has no dictionary entry, so ID(c.None), Title(c.None) and the rest
        ''' throw KeyNotFoundException.
        ''' </summary>
        None

        'Part B
        'basically the entire Part 1 of all PBPs
        B1a
        ''' <summary>
        ''' Within a section, a lowercase letter marks a subgroup and trailing digits mark its
        ''' children. B1a is the group and B1a1 to B1a3 sit under it, matching IDs "1a", "1a1" to
        ''' "1a3".
        ''' </summary>
        B1a1
        B1a2
        B1a3
        B1b
        B1b1
        B1b2
        ''' <summary>
        ''' Sections with no letter subgroup use an underscore before the child number. B2_1 carries
        ''' ID "2-1", and ToEnum maps "-" to "_" so that "B2-1" resolves here.
        ''' </summary>
        B2
        B2_1
        B2_2
        B3
        B3_1
        B3_2
        B3_3
        B3_4
        B4a
        B4b
        B4c
        B4c1
        B4c2
        B4c3
        B5
        B6
        B6_1
        B6_2
        B6_3
        B6_4
        B7a
        B7b
        B7b1
        B7b2
        B7c
        B7d
        B7e
        B7e1
        B7e2
        B7f
        B7g
        B7h
        B7h1
        B7h2
        B7i
        B7i1
        B7i2
        B7j
        B7k
        B8a
        B8a1
        B8a2
        B8b
        B8b1
        B8b2
        B8b3
        B9a
        B9a1
        B9a2
        B9b
        B9c
        B9c1
        B9c2
        B9d
        B10a
        B10a1
        B10a2
        B10b
        B10b1
        B10b2
        B11a
        B11a1
        B11a2
        B11a3
        B11b
        B11b1
        B11b2
        B11c
        B11c1
        B11c2
        ''' <summary>
        ''' Sections with a single category, such as B12, B5 and B20, have no parent-node member
        ''' below. The member itself holds the title.
        ''' </summary>
        B12
        B13a
        B13b
        B13c
        B13d
        B13e
        B13f
        B13g
        B13h
        B13h1
        B13h2
        B13h3
        B13h4
        B13h5
        B13h6
        B13h7
        B13h8
        B13h9
        ''' <summary>
        ''' The trailing number can run to two digits (B13h10 to B13h52). Parsing compares whole
        ''' names, so "B13h1" never matches B13h10.
        ''' </summary>
        B13h10
        B13h11
        B13h12
        B13h13
        B13h14
        B13h15
        B13h16
        B13h17
        B13h18
        B13h19
        B13h20
        B13h21
        B13h22
        B13h23
        B13h24
        B13h25
        B13h26
        B13h27
        B13h28
        B13h29
        B13h30
        B13h31
        B13h32
        B13h33
        B13h34
        B13h35
        B13h36
        B13h37
        B13h38
        B13h39
        B13h40
        B13h41
        B13h42
        B13h43
        B13h44
        B13h45
        B13h46
        B13h47
        B13h48
        B13h49
        B13h50
        B13h51
        B13h52
        ''' <summary>
        ''' Section 14 mixes grouped members (B14c, B14e with numbered children) and ungrouped ones
        ''' (B14a, B14b, B14d). Only the grouped ones have children listed.
        ''' </summary>
        B14a
        B14b
        B14c
        B14c1
        B14c2
        B14c3
        B14c4
        B14c5
        B14c6
        B14c7
        B14c8
        B14c9
        B14c10
        B14c11
        B14c12
        B14c13
        B14c14
        B14c15
        B14c16
        B14c17
        B14c18
        B14c19
        B14c20
        B14c21
        B14c22
        B14d
        B14e
        B14e1
        B14e2
        B14e3
        B14e4
        B14e5
        ''' <summary>
        ''' B15 has both a table entry of its own and underscore children. There is no B15 member
        ''' among the parent nodes at the bottom, so this one member serves both roles.
        ''' </summary>
        B15
        B15_1
        B15_2
        B16a
        B16a1
        B16a2
        B16a3
        B16a4
        B16b
        B16b1
        B16b2
        B16b3
        B16b4
        B16b5
        B16b6
        B16b7
        B17a
        B17a1
        B17a2
        B17b
        B17b1
        B17b2
        B17b3
        B17b4
        B17b5
        B18a
        B18a1
        B18a2
        B18b
        B18b1
        B18b2
        B18b3
        B18b4
        ''' <summary>
        ''' B20 is the last numbered section member. Its ID "20" follows the same pattern as the
        ''' others.
        ''' </summary>
        B20

        ''' <summary>
        ''' These two sit outside the numbered sections. Their IDs in the table are "POS" and "VT",
        ''' so ToEnum("pos") resolves to c.POS.
        ''' </summary>
        POS
        VT

        'parent nodes (not specific benefits, but useful to lookup)
        B1
        ''' <summary>
        ''' These parent members are declared after every table-backed member, so adding them here
        ''' leaves the numbers of the benefit members unchanged. None of them has a dictionary
        ''' entry. ToEnum("B4") returns c.B4, but passing that to ID, Title, NMCTitle or ErrorTitle
        ''' throws KeyNotFoundException.
        ''' </summary>
        B4
        B7
        B8
        B9
        B10
        B11
        B13
        B14
        B16
        B17
        B18
    End Enum

    ''' <summary>
    ''' The initializer runs when the module is first used. Each pair goes through Dictionary.Add,
    ''' so a duplicated key throws while the module is being set up, and every lookup function then
    ''' fails. A new category needs both a member in enum c and a line here, otherwise the lookup
    ''' functions throw for it. Keys are unique, but Title values are not: "Other 1" appears for
    ''' both B13d and B13h15.
    ''' </summary>
    Private _catLookup As New Dictionary(Of basCategoryLookup.c, CategoryLook) From {
        {c.B1a, New CategoryLook() With {.ID = "1a", .Title = "Inpatient Hospital-Acute"}},
        {c.B1a1, New CategoryLook() With {.ID = "1a1", .Title = "Additional Days for Inpatient Hospital-Acute"}},
        {c.B1a2, New CategoryLook() With {.ID = "1a2", .Title = "Non-Medicare-covered Stay for Inpatient Hospital-Acute"}},
        {c.B1a3, New CategoryLook() With {.ID = "1a3", .Title = "Upgrades for Inpatient Hospital-Acute"}},
        {c.B1b, New CategoryLook() With {.ID = "1b", .Title = "Inpatient Hospital Psychiatric"}},
        {c.B1b1, New CategoryLook() With {.ID = "1b1", .Title = "Additional Days for Inpatient Hospital Psychiatric"}},
        {c.B1b2, New CategoryLook() With {.ID = "1b2", .Title = "Non-Medicare-covered Stay for Inpatient Hospital Psychiatric"}},
        {c.B2, New CategoryLook() With {.ID = "2", .Title = "Skilled Nursing Facility (SNF)"}},
        {c.B2_1, New CategoryLook() With {.ID = "2-1", .Title = "Additional Days beyond Medicare-covered for Skilled Nursing Facility (SNF)"}},
        {c.B2_2, New CategoryLook() With {.ID = "2-2", .Title = "Non-Medicare-covered Stay for Skilled Nursing Facility (SNF)"}},
        {c.B3, New CategoryLook() With {.ID = "3", .Title = "Cardiac and Pulmonary Rehabilitation Services"}},
        {c.B3_1, New CategoryLook() With {.ID = "3-1", .Title = "Cardiac Rehabilitation Services",
                                                 .NMCTitle = "Additional Cardiac Rehabilitation Services"}},
        {c.B3_2, New CategoryLook() With {.ID = "3-2", .Title = "Intensive Cardiac Rehabilitation Services",
                                                 .NMCTitle = "Additional Intensive Cardiac Rehabilitation Services"}},
        {c.B3_3, New CategoryLook() With {.ID = "3-3", .Title = "Pulmonary Rehabilitation Services",
                                                 .NMCTitle = "Additional Pulmonary Rehabilitation Services"}},
        {c.B3_4, New CategoryLook() With {.ID = "3-4", .Title = "Supervised Exercise Therapy (SET) for Symptomatic Peripheral Artery Disease (PAD) Services",
                                                 .NMCTitle = "Additional Supervised Exercise Therapy (SET) for Symptomatic Peripheral Artery Disease (PAD) Services"}},
        {c.B4a, New CategoryLook() With {.ID = "4a", .Title = "Emergency/Post-Stabilization Services"}},
        {c.B4b, New CategoryLook() With {.ID = "4b", .Title = "Urgently Needed Services"}},
        {c.B4c, New CategoryLook() With {.ID = "4c", .Title = "Worldwide Emergency/Urgent Coverage"}},
        {c.B4c1, New CategoryLook() With {.ID = "4c1", .Title = "Worldwide Emergency Coverage"}},
        {c.B4c2, New CategoryLook() With {.ID = "4c2", .Title = "Worldwide Urgent Coverage"}},
        {c.B4c3, New CategoryLook() With {.ID = "4c3", .Title = "Worldwide Emergency Transportation"}},
        {c.B5, New CategoryLook() With {.ID = "5", .Title = "Partial Hospitalization"}},
        {c.B6, New CategoryLook() With {.ID = "6", .Title = "Home Health Services"}},
        {c.B6_1, New CategoryLook() With {.ID = "6-1", .Title = "Additional Hours of Care"}},
        {c.B6_2, New CategoryLook() With {.ID = "6-2", .Title = "Personal Care Services"}},
        {c.B6_3, New CategoryLook() With {.ID = "6-3", .Title = "Other 1 for Home Health Services"}},
        {c.B6_4, New CategoryLook() With {.ID = "6-4", .Title = "Other 2 for Home Health Services"}},
        {c.B7a, New CategoryLook() With {.ID = "7a", .Title = "Primary Care Physician Services"}},
        {c.B7b, New CategoryLook() With {.ID = "7b", .Title = "Chiropractic Services"}},
        {c.B7b1, New CategoryLook() With {.ID = "7b1", .Title = "Routine Chiropractic Care"}},
        {c.B7b2, New CategoryLook() With {.ID = "7b2", .Title = "Other Chiropractic Services"}},
        {c.B7c, New CategoryLook() With {.ID = "7c", .Title = "Occupational Therapy Services",
                                                 .NMCTitle = "Non-Medicare-covered Occupational Therapy Service"}},
        {c.B7d, New CategoryLook() With {.ID = "7d", .Title = "Physician Specialist Services"}},
        {c.B7e, New CategoryLook() With {.ID = "7e", .Title = "Mental Health Specialty Services"}},
        {c.B7e1, New CategoryLook() With {.ID = "7e1", .Title = "Individual Sessions for Mental Health Specialty Services"}},
        {c.B7e2, New CategoryLook() With {.ID = "7e2", .Title = "Group Sessions for Mental Health Specialty Services"}},
        {c.B7f, New CategoryLook() With {.ID = "7f", .Title = "Podiatry Services",
                                                 .NMCTitle = "Podiatry Services: Routine Foot Care"}},
        {c.B7g, New CategoryLook() With {.ID = "7g", .Title = "Other Health Care Professional"}},
        {c.B7h, New CategoryLook() With {.ID = "7h", .Title = "Psychiatric Services"}},
        {c.B7h1, New CategoryLook() With {.ID = "7h1", .Title = "Individual Sessions for Psychiatric Services"}},
        {c.B7h2, New CategoryLook() With {.ID = "7h2", .Title = "Group Sessions for Psychiatric Services"}},
        {c.B7i, New CategoryLook() With {.ID = "7i", .Title = "Physical Therapy and Speech-Language Pathology Services"}},
        {c.B7i1, New CategoryLook() With {.ID = "7i1", .Title = "Other 1 for PT and SP Services"}},
        {c.B7i2, New CategoryLook() With {.ID = "7i2", .Title = "Other 2 for PT and SP Services"}},
        {c.B7j, New CategoryLook() With {.ID = "7j", .Title = "Additional Telehealth Services"}},
        {c.B7k, New CategoryLook() With {.ID = "7k", .Title = "Opioid Treatment Program Services"}},
        {c.B8a, New CategoryLook() With {.ID = "8a", .Title = "Diagnostic Procedures/Tests/Lab Services"}},
        {c.B8a1, New CategoryLook() With {.ID = "8a1", .Title = "Diagnostic Procedures/Tests"}},
        {c.B8a2, New CategoryLook() With {.ID = "8a2", .Title = "Lab Services"}},
        {c.B8b, New CategoryLook() With {.ID = "8b", .Title = "Outpatient Diagnostic/Therapeutic Radiological Services"}},
        {c.B8b1, New CategoryLook() With {.ID = "8b1", .Title = "Diagnostic Radiological Services"}},
        {c.B8b2, New CategoryLook() With {.ID = "8b2", .Title = "Therapeutic Radiological Services"}},
        {c.B8b3, New CategoryLook() With {.ID = "8b3", .Title = "Outpatient X-Ray Services"}},
        {c.B9a, New CategoryLook() With {.ID = "9a", .Title = "Outpatient Hospital Services"}},
        {c.B9a1, New CategoryLook() With {.ID = "9a1", .Title = "Outpatient Hospital Services"}},
        {c.B9a2, New CategoryLook() With {.ID = "9a2", .Title = "Observation Services"}},
        {c.B9b, New CategoryLook() With {.ID = "9b", .Title = "Ambulatory Surgical Center (ASC) Services"}},
        {c.B9c, New CategoryLook() With {.ID = "9c", .Title = "Outpatient Substance Abuse"}},
        {c.B9c1, New CategoryLook() With {.ID = "9c1", .Title = "Individual Sessions for Outpatient Substance Abuse"}},
        {c.B9c2, New CategoryLook() With {.ID = "9c2", .Title = "Group Sessions for Outpatient Substance Abuse"}},
        {c.B9d, New CategoryLook() With {.ID = "9d", .Title = "Outpatient Blood Services"}},
        {c.B10a, New CategoryLook() With {.ID = "10a", .Title = "Ambulance Services"}},
        {c.B10a1, New CategoryLook() With {.ID = "10a1", .Title = "Ground Ambulance Services"}},
        {c.B10a2, New CategoryLook() With {.ID = "10a2", .Title = "Air Ambulance Services"}},
        {c.B10b, New CategoryLook() With {.ID = "10b", .Title = "Transportation Services"}},
        {c.B10b1, New CategoryLook() With {.ID = "10b1", .Title = "Transportation Services - Plan Approved Health-related Location"}},
        {c.B10b2, New CategoryLook() With {.ID = "10b2", .Title = "Transportation Services - Any Health-related Location"}},
        {c.B11a, New CategoryLook() With {.ID = "11a", .Title = "Durable Medical Equipment (DME)"}},
        {c.B11a1, New CategoryLook() With {.ID = "11a1", .Title = "Durable Medical Equipment for use outside the home"}},
        {c.B11a2, New CategoryLook() With {.ID = "11a2", .Title = "Other 1 for Durable Medical Equipment"}},
        {c.B11a3, New CategoryLook() With {.ID = "11a3", .Title = "Other 2 for Durable Medical Equipment"}},
        {c.B11b, New CategoryLook() With {.ID = "11b", .Title = "Prosthetics/Medical Supplies"}},
        {c.B11b1, New CategoryLook() With {.ID = "11b1", .Title = "Prosthetic Devices"}},
        {c.B11b2, New CategoryLook() With {.ID = "11b2", .Title = "Medical Supplies"}},
        {c.B11c, New CategoryLook() With {.ID = "11c", .Title = "Diabetic Supplies and Services"}},
        {c.B11c1, New CategoryLook() With {.ID = "11c1", .Title = "Diabetic Supplies"}},
        {c.B11c2, New CategoryLook() With {.ID = "11c2", .Title = "Diabetic Therapeutic Shoes or Inserts"}},
        {c.B12, New CategoryLook() With {.ID = "12", .Title = "Dialysis Services"}},
        {c.B13a, New CategoryLook() With {.ID = "13a", .Title = "Acupuncture"}},
        {c.B13b, New CategoryLook() With {.ID = "13b", .Title = "Over-the-Counter (OTC) Items"}},
        {c.B13c, New CategoryLook() With {.ID = "13c", .Title = "Meal Benefit"}},
        {c.B13d, New CategoryLook() With {.ID = "13d", .Title = "Other 1"}},
        {c.B13e, New CategoryLook() With {.ID = "13e", .Title = "Other 2"}},
        {c.B13f, New CategoryLook() With {.ID = "13f", .Title = "Other 3"}},
        {c.B13g, New CategoryLook() With {.ID = "13g", .Title = "Dual Eligible SNPs with Highly Integrated Services"}},
        {c.B13h, New CategoryLook() With {.ID = "13h", .Title = "Additional Services"}},
        {c.B13h1, New CategoryLook() With {.ID = "13h1", .Title = "Early and Periodic Screening, Diagnostic, and Treatment (EPSDT) Services"}},
        {c.B13h2, New CategoryLook() With {.ID = "13h2", .Title = "Tobacco Cessation Counseling for Pregnant Women"}},
        {c.B13h3, New CategoryLook() With {.ID = "13h3", .Title = "Freestanding Birth Center Services"}},
        {c.B13h4, New CategoryLook() With {.ID = "13h4", .Title = "Respiratory Care Services"}},
        {c.B13h5, New CategoryLook() With {.ID = "13h5", .Title = "Family Planning Services"}},
        {c.B13h6, New CategoryLook() With {.ID = "13h6", .Title = "Nursing Home Services"}},
        {c.B13h7, New CategoryLook() With {.ID = "13h7", .Title = "Home and Community Based Services"}},
        {c.B13h8, New CategoryLook() With {.ID = "13h8", .Title = "Personal Care Services"}},
        {c.B13h9, New CategoryLook() With {.ID = "13h9", .Title = "Self-Directed Personal Assistance Services"}},
        {c.B13h10, New CategoryLook() With {.ID = "13h10", .Title = "Private Duty Nursing Services"}},
        {c.B13h11, New CategoryLook() With {.ID = "13h11", .Title = "Case Management (Long Term Care)"}},
        {c.B13h12, New CategoryLook() With {.ID = "13h12", .Title = "Institution for Mental Disease Services for Individuals 65 or Older"}},
        {c.B13h13, New CategoryLook() With {.ID = "13h13", .Title = "Services in an Intermediate Care Facility for Individuals with Intellectual Disabilities"}},
        {c.B13h14, New CategoryLook() With {.ID = "13h14", .Title = "Case Management"}},
        {c.B13h15, New CategoryLook() With {.ID = "13h15", .Title = "Other 1"}},
        {c.B13h16, New CategoryLook() With {.ID = "13h16", .Title = "Other 2"}},
        {c.B13h17, New CategoryLook() With {.ID = "13h17", .Title = "Other 3"}},
        {c.B13h18, New CategoryLook() With {.ID = "13h18", .Title = "Other 4"}},
        {c.B13h19, New CategoryLook() With {.ID = "13h19", .Title = "Other 5"}},
        {c.B13h20, New CategoryLook() With {.ID = "13h20", .Title = "Other 6"}},
        {c.B13h21, New CategoryLook() With {.ID = "13h21", .Title = "Other 7"}},
        {c.B13h22, New CategoryLook() With {.ID = "13h22", .Title = "Other 8"}},
        {c.B13h23, New CategoryLook() With {.ID = "13h23", .Title = "Other 9"}},
        {c.B13h24, New CategoryLook() With {.ID = "13h24", .Title = "Other 10"}},
        {c.B13h25, New CategoryLook() With {.ID = "13h25", .Title = "Other 11"}},
        {c.B13h26, New CategoryLook() With {.ID = "13h26", .Title = "Other 12"}},
        {c.B13h27, New CategoryLook() With {.ID = "13h27", .Title = "Other 13"}},
        {c.B13h28, New CategoryLook() With {.ID = "13h28", .Title = "Other 14"}},
        {c.B13h29, New CategoryLook() With {.ID = "13h29", .Title = "Other 15"}},
        {c.B13h30, New CategoryLook() With {.ID = "13h30", .Title = "Other 16"}},
        {c.B13h31, New CategoryLook() With {.ID = "13h31", .Title = "Other 17"}},
        {c.B13h32, New CategoryLook() With {.ID = "13h32", .Title = "Other 18"}},
        {c.B13h33, New CategoryLook() With {.ID = "13h33", .Title = "Other 19"}},
        {c.B13h34, New CategoryLook() With {.ID = "13h34", .Title = "Other 20"}},
        {c.B13h35, New CategoryLook() With {.ID = "13h35", .Title = "Other 21"}},
        {c.B13h36, New CategoryLook() With {.ID = "13h36", .Title = "Other 22"}},
        {c.B13h37, New CategoryLook() With {.ID = "13h37", .Title = "Other 23"}},
        {c.B13h38, New CategoryLook() With {.ID = "13h38", .Title = "Other 24"}},
        {c.B13h39, New CategoryLook() With {.ID = "13h39", .Title = "Other 25"}},
        {c.B13h40, New CategoryLook() With {.ID = "13h40", .Title = "Other 26"}},
        {c.B13h41, New CategoryLook() With {.ID = "13h41", .Title = "Other 27"}},
        {c.B13h42, New CategoryLook() With {.ID = "13h42", .Title = "Other 28"}},
        {c.B13h43, New CategoryLook() With {.ID = "13h43", .Title = "Other 29"}},
        {c.B13h44, New CategoryLook() With {.ID = "13h44", .Title = "Other 30"}},
        {c.B13h45, New CategoryLook() With {.ID = "13h45", .Title = "Other 31"}},
        {c.B13h46, New CategoryLook() With {.ID = "13h46", .Title = "Other 32"}},
        {c.B13h47, New CategoryLook() With {.ID = "13h47", .Title = "Other 33"}},
        {c.B13h48, New CategoryLook() With {.ID = "13h48", .Title = "Other 34"}},
        {c.B13h49, New CategoryLook() With {.ID = "13h49", .Title = "Other 35"}},
        {c.B13h50, New CategoryLook() With {.ID = "13h50", .Title = "Other 36"}},
        {c.B13h51, New CategoryLook() With {.ID = "13h51", .Title = "Other 37"}},
        {c.B13h52, New CategoryLook() With {.ID = "13h52", .Title = "Other 38"}},
        {c.B14a, New CategoryLook() With {.ID = "14a", .Title = "Medicare-covered Zero Dollar Preventive Services"}},
        {c.B14b, New CategoryLook() With {.ID = "14b", .Title = "Annual Physical Exam"}},
        {c.B14c, New CategoryLook() With {.ID = "14c", .Title = "Eligible Supplemental Benefits"}},
        {c.B14c1, New CategoryLook() With {.ID = "14c1", .Title = "Health Education"}},
        {c.B14c2, New CategoryLook() With {.ID = "14c2", .Title = "Nutritional/Dietary Benefit"}},
        {c.B14c3, New CategoryLook() With {.ID = "14c3", .Title = "Additional Sessions of Smoking and Tobacco Cessation Counseling"}},
        {c.B14c4, New CategoryLook() With {.ID = "14c4", .Title = "Fitness Benefit"}},
        {c.B14c5, New CategoryLook() With {.ID = "14c5", .Title = "Enhanced Disease Management"}},
        {c.B14c6, New CategoryLook() With {.ID = "14c6", .Title = "Telemonitoring Services"}},
        {c.B14c7, New CategoryLook() With {.ID = "14c7", .Title = "Remote Access Technologies"}},
        {c.B14c8, New CategoryLook() With {.ID = "14c8", .Title = "Home and Bathroom Safety Devices and Modifications"}},
        {c.B14c9, New CategoryLook() With {.ID = "14c9", .Title = "Counseling Services"}},
        {c.B14c10, New CategoryLook() With {.ID = "14c10", .Title = "In-Home Safety Assessment"}},
        {c.B14c11, New CategoryLook() With {.ID = "14c11", .Title = "Personal Emergency Response System (PERS)"}},
        {c.B14c12, New CategoryLook() With {.ID = "14c12", .Title = "Medical Nutrition Therapy (MNT)"}},
        {c.B14c13, New CategoryLook() With {.ID = "14c13", .Title = "Post discharge In-Home Medication Reconciliation"}},
        {c.B14c14, New CategoryLook() With {.ID = "14c14", .Title = "Re-admission Prevention"}},
        {c.B14c15, New CategoryLook() With {.ID = "14c15", .Title = "Wigs for Hair Loss Related to Chemotherapy"}},
        {c.B14c16, New CategoryLook() With {.ID = "14c16", .Title = "Weight Management Programs"}},
        {c.B14c17, New CategoryLook() With {.ID = "14c17", .Title = "Alternative Therapies"}},
        {c.B14c18, New CategoryLook() With {.ID = "14c18", .Title = "Therapeutic Massage"}},
        {c.B14c19, New CategoryLook() With {.ID = "14c19", .Title = "Adult Day Health Services"}},
        {c.B14c20, New CategoryLook() With {.ID = "14c20", .Title = "Home-Based Palliative Care"}},
        {c.B14c21, New CategoryLook() With {.ID = "14c21", .Title = "In-Home Support Services"}},
        {c.B14c22, New CategoryLook() With {.ID = "14c22", .Title = "Support for Caregivers Of Enrollees"}},
        {c.B14d, New CategoryLook() With {.ID = "14d", .Title = "Kidney Disease Education Services"}},
        {c.B14e, New CategoryLook() With {.ID = "14e", .Title = "Other Medicare-covered Preventive Services"}},
        {c.B14e1, New CategoryLook() With {.ID = "14e1", .Title = "Glaucoma Screening"}},
        {c.B14e2, New CategoryLook() With {.ID = "14e2", .Title = "Diabetes Self-Management Training"}},
        {c.B14e3, New CategoryLook() With {.ID = "14e3", .Title = "Barium Enemas"}},
        {c.B14e4, New CategoryLook() With {.ID = "14e4", .Title = "Digital Rectal Exams"}},
        {c.B14e5, New CategoryLook() With {.ID = "14e5", .Title = "EKG following Welcome Visit"}},
        {c.B15, New CategoryLook() With {.ID = "15", .Title = "Medicare Part B Rx Drugs"}},
        {c.B15_1, New CategoryLook() With {.ID = "15-1", .Title = "Medicare Part B Chemotherapy/Radiation Drugs"}},
        {c.B15_2, New CategoryLook() With {.ID = "15-2", .Title = "Other Medicare Part B Drugs"}},
        {c.B16a, New CategoryLook() With {.ID = "16a", .Title = "Preventive Dental"}},
        {c.B16a1, New CategoryLook() With {.ID = "16a1", .Title = "Oral Exams"}},
        {c.B16a2, New CategoryLook() With {.ID = "16a2", .Title = "Prophylaxis (Cleaning)"}},
        {c.B16a3, New CategoryLook() With {.ID = "16a3", .Title = "Fluoride Treatment"}},
        {c.B16a4, New CategoryLook() With {.ID = "16a4", .Title = "Dental X-Rays"}},
        {c.B16b, New CategoryLook() With {.ID = "16b", .Title = "Comprehensive Dental"}},
        {c.B16b1, New CategoryLook() With {.ID = "16b1", .Title = "Non-routine Services"}},
        {c.B16b2, New CategoryLook() With {.ID = "16b2", .Title = "Diagnostic Services"}},
        {c.B16b3, New CategoryLook() With {.ID = "16b3", .Title = "Restorative Services"}},
        {c.B16b4, New CategoryLook() With {.ID = "16b4", .Title = "Endodontics"}},
        {c.B16b5, New CategoryLook() With {.ID = "16b5", .Title = "Periodontics"}},
        {c.B16b6, New CategoryLook() With {.ID = "16b6", .Title = "Extractions"}},
        {c.B16b7, New CategoryLook() With {.ID = "16b7", .Title = "Prosthodontics, Other Oral/Maxillofacial Surgery, Other Services"}},
        {c.B17a, New CategoryLook() With {.ID = "17a", .Title = "Eye Exams"}},
        {c.B17a1, New CategoryLook() With {.ID = "17a1", .Title = "Routine Eye Exams"}},
        {c.B17a2, New CategoryLook() With {.ID = "17a2", .Title = "Other Eye Exam Services"}},
        {c.B17b, New CategoryLook() With {.ID = "17b", .Title = "Eyewear"}},
        {c.B17b1, New CategoryLook() With {.ID = "17b1", .Title = "Contact Lenses"}},
        {c.B17b2, New CategoryLook() With {.ID = "17b2", .Title = "Eyeglasses (lenses and frames)"}},
        {c.B17b3, New CategoryLook() With {.ID = "17b3", .Title = "Eyeglass lenses"}},
        {c.B17b4, New CategoryLook() With {.ID = "17b4", .Title = "Eyeglass frames"}},
        {c.B17b5, New CategoryLook() With {.ID = "17b5", .Title = "Upgrades"}},
        {c.B18a, New CategoryLook() With {.ID = "18a", .Title = "Hearing Exams"}},
        {c.B18a1, New CategoryLook() With {.ID = "18a1", .Title = "Routine Hearing Exams"}},
        {c.B18a2, New CategoryLook() With {.ID = "18a2", .Title = "Fitting/Evaluation for Hearing Aid"}},
        {c.B18b, New CategoryLook() With {.ID = "18b", .Title = "Hearing Aids"}},
        {c.B18b1, New CategoryLook() With {.ID = "18b1", .Title = "Hearing Aids (All Types)"}},
        {c.B18b2, New CategoryLook() With {.ID = "18b2", .Title = "Hearing Aids - Inner Ear"}},
        {c.B18b3, New CategoryLook() With {.ID = "18b3", .Title = "Hearing Aids - Outer Ear"}},
        {c.B18b4, New CategoryLook() With {.ID = "18b4", .Title = "Hearing Aids - Over the Ear"}},
        {c.B20, New CategoryLook() With {.ID = "20", .Title = "Prescription Drugs (Cost Plans Only)"}},
        {c.POS, New CategoryLook() With {.ID = "POS", .Title = "POS option"}},
        {c.VT, New CategoryLook() With {.ID = "VT", .Title = "Visitor/Travel program"}}
    }

    ''' <summary>
    ''' Reads the code straight from the table. ID(c.B2_1) gives "2-1". Members with no entry (None
    ''' and the parent nodes) throw KeyNotFoundException, because the indexer is used rather than
    ''' TryGetValue.
    ''' </summary>
    Public Function ID(ByVal cat As c) As String
        Return _catLookup(cat).ID
    End Function

    ''' <summary>
    ''' Same lookup as ID, returning the display title. Titles can repeat: B9a and B9a1 both give
    ''' "Outpatient Hospital Services". So the title alone cannot identify a category, and
    ''' ErrorTitle prefixes it with the ID.
    ''' </summary>
    Public Function Title(ByVal cat As c) As String
        Return _catLookup(cat).Title
    End Function

    ''' <summary>
    ''' Returns Nothing for every category except the six that set NMCTitle. For example,
    ''' NMCTitle(c.B7f) gives "Podiatry Services: Routine Foot Care", while NMCTitle(c.B7a) gives
    ''' Nothing. Callers must handle the Nothing case themselves. An unmapped member throws, as in
    ''' ID.
    ''' </summary>
    Public Function NMCTitle(ByVal cat As c) As String
        Return _catLookup(cat).NMCTitle
    End Function

    ''' <summary>
    ''' Combines code and title with a colon. ErrorTitle(c.B4c2) gives "4c2: Worldwide Urgent
    ''' Coverage". The table is indexed twice, once per field, and an unmapped member throws on the
    ''' first lookup.
    ''' </summary>
    Public Function ErrorTitle(ByVal cat As c) As String
        Return String.Format("{0}: {1}", _catLookup(cat).ID, _catLookup(cat).Title)
    End Function

    ''' <summary>
    ''' parse any given category string into its enum, if possible
    ''' </summary>
    Public Function ToEnum(ByVal cat As String) As c
        ' Never assigned except after a successful, verified parse. On any failure the function
        ' therefore returns the default value 0, which is c.None.
        Dim e As c
        ' Every failure lands in the single Catch below: a null cat (Replace throws
        ' NullReferenceException), an unknown name from Enum.Parse, or the mismatch check. Callers
        ' cannot tell from the result whether the input was "None" or unparseable.
        Try
            ' Case-insensitive match against member names, not codes. "b3-2" becomes "b3_2" and
            ' yields B3_2, while a bare code like "3-2" fails. A digits-only string such as "5" is
            ' read by Enum.Parse as an underlying value, so the parsed name must match the input.
            Dim parsed As c = [Enum].Parse(GetType(c), cat.Replace("-", "_"), True)
            ' This check is needed because Enum.Parse accepts more than names. "5" parses to value
            ' 5, which is B1b, and its ToString "B1b" does not equal "5", so it is rejected.
            ' "B1a,B1b" parses as the numeric Or of 1 and 5, which gives 5 and also fails the
            ' check. " b3-2 " parses to B3_2, and that matches the trimmed "b3_2" regardless of
            ' case.
            If Not String.Equals(parsed.ToString(), cat.Replace("-", "_").Trim(), StringComparison.OrdinalIgnoreCase) Then
                ' Throwing here sends the mismatch down the same Catch path as a failed parse, so
                ' all rejections report the same way.
                Throw New ArgumentException(cat)
            End If
            ' Assigned only after the name check has passed. A value that Parse produced but the
            ' check rejected never leaks out.
            e = parsed
        Catch ex As Exception
            ' Debug.Write only produces output in builds where DEBUG is defined, so in release
            ' builds the message box is the only sign of failure.
            Debug.Write("cannot find variable in enumeration")
            ' Shows a modal dialog and blocks until the user closes it. Every bad string therefore
            ' interrupts the caller, and code running without a UI will still try to display it. A
            ' null cat shows the message with nothing after the dash.
            MsgBox("cannot locate cat enum - " & cat)
        End Try
        ' Returns either the verified member or c.None. Any code that passes the result on to ID
        ' or Title should check for c.None first, since None has no table entry.
        Return e
    End Function

End Module
