Partial Friend Class Templates

    ''' <summary>
    ''' A Const with no access modifier is Private, so only this class can use it.
    ''' </summary>
    Const NA As Integer = 0

    ''' <summary>
    ''' These fields are Shared, so every instance reads the same copy of each table. None of them
    ''' has an initializer, so each stays Nothing until it is assigned, and its bounds come from the
    ''' array assigned to it.
    ''' </summary>
    Shared TemplateData1(,) As Integer
    Shared TemplateData2(,) As Integer
    Shared TemplateData3(,) As Integer
    Shared TemplateData4(,) As Integer
    Shared TemplateData5(,) As Integer
    Shared TemplateData6(,) As Integer
    Shared TemplateData7(,) As Integer
    Shared TemplateData8(,) As Integer
    Shared TemplateData9(,) As Integer
    Shared TemplateData10(,) As Integer
    Shared TemplateData11(,) As Integer
    Shared TemplateData12(,) As Integer
    Shared TemplateData13(,) As Integer
    Shared TemplateData14(,) As Integer
    Shared TemplateData15(,) As Integer
    Shared TemplateData16(,) As Integer
    Shared TemplateData17(,) As Integer
    Shared TemplateData18(,) As Integer
    Shared TemplateData19(,) As Integer
    Shared TemplateData20(,) As Integer
    Shared TemplateData21(,) As Integer
    Shared TemplateData22(,) As Integer
    Shared TemplateData23(,) As Integer
    Shared TemplateData24(,) As Integer
    Shared TemplateData25(,) As Integer
    Shared TemplateData26(,) As Integer
    Shared TemplateData27(,) As Integer
    Shared TemplateData28(,) As Integer
    Shared TemplateData29(,) As Integer
    Shared TemplateData30(,) As Integer
    Shared TemplateData31(,) As Integer
    Shared TemplateData32(,) As Integer
    Shared TemplateData33(,) As Integer
    Shared TemplateData34(,) As Integer
    Shared TemplateData35(,) As Integer
    Shared TemplateData36(,) As Integer
    Shared TemplateData37(,) As Integer
    Shared TemplateData38(,) As Integer
    Shared TemplateData39(,) As Integer
    Shared TemplateData40(,) As Integer
    Shared TemplateData41(,) As Integer
    Shared TemplateData42(,) As Integer
    Shared TemplateData43(,) As Integer
    Shared TemplateData44(,) As Integer
    Shared TemplateData45(,) As Integer
    Shared TemplateData46(,) As Integer
    Shared TemplateData47(,) As Integer
    Shared TemplateData48(,) As Integer
    Shared TemplateData49(,) As Integer
    Shared TemplateData50(,) As Integer
    Shared TemplateData51(,) As Integer
    Shared TemplateData52(,) As Integer
    Shared TemplateData53(,) As Integer
    Shared TemplateData54(,) As Integer
    Shared TemplateData55(,) As Integer
    Shared TemplateData56(,) As Integer
    Shared TemplateData57(,) As Integer
    Shared TemplateData58(,) As Integer
    Shared TemplateData59(,) As Integer
    ''' <summary>
    ''' From here on, each table's name carries the element type after its number.
    ''' </summary>
    Shared TemplateData60_InvertLine2(,) As Integer
    Shared TemplateData61_InvertLine3(,) As Integer
    Shared TemplateData62_InvertTri3(,) As Integer
    Shared TemplateData63_InvertTri6(,) As Integer
    Shared TemplateData64_InvertQuad4(,) As Integer
    Shared TemplateData65_InvertQuad8(,) As Integer
    Shared TemplateData66_InvertQuad9(,) As Integer
    Shared TemplateData67_InvertTet4(,) As Integer
    Shared TemplateData68_InvertTet10(,) As Integer
    Shared TemplateData69_InvertPyr5(,) As Integer
    Shared TemplateData70_InvertPyr13(,) As Integer
    Shared TemplateData71_InvertWedge6(,) As Integer
    Shared TemplateData72_InvertWedge15(,) As Integer
    Shared TemplateData73_InvertHex8(,) As Integer
    Shared TemplateData74_InvertHex20(,) As Integer

    Shared TemplateData75_Hole(,) As Integer
    Shared TemplateData76_Hole(,) As Integer

    ''' <summary>
    ''' Each entry is a separate two-dimensional table, so every entry keeps its own row and column
    ''' counts. This array is Nothing until it is assigned, and indexing it before then throws a
    ''' NullReferenceException.
    ''' </summary>
    Shared TemplateData()(,) As Integer

End Class
