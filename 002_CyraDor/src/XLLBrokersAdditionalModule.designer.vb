Partial Class XLLBrokersAdditionalModule
    Inherits AddinExpress.MSO.ADXXLLAdditionalModule

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
       components = new System.ComponentModel.Container()
      adxExcelFunctionCategory_RealTimeData = New AddinExpress.MSO.ADXExcelFunctionCategory(components)
      Me.AdxExcelFunctionDescriptor1 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor2 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor3 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor4 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor5 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor6 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor7 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor8 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor9 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor10 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor11 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor12 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor13 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor14 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor15 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor16 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor17 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor18 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor19 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor20 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor21 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor22 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor23 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor24 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor25 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor26 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor27 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor28 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor29 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor30 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor31 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor32 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor33 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor34 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor35 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor36 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor37 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor38 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor39 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor40 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor41 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor42 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor44 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor45 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor46 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor47 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor48 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor49 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor50 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor51 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor52 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor53 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor54 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor55 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor56 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor57 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor58 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor59 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor60 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor61 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor62 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor63 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor64 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor65 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor66 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor67 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor68 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor69 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor70 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor71 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor72 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor73 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor74 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor75 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor76 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor77 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor78 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor79 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor80 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor81 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor82 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor83 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor84 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor85 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor86 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor87 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor88 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor89 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor90 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor91 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor92 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor93 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor94 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor95 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor96 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor97 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor98 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor99 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor100 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor101 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor102 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor103 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor104 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor105 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor106 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor108 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor107 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor109 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.AdxExcelFunctionDescriptor110 = New AddinExpress.MSO.ADXExcelFunctionDescriptor(Me.components)
      Me.adxExcelFunctionCategory_RealTimeData.CategoryName = "Pelteren Realtime Data"
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor1)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor2)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor3)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor4)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor5)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor6)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor7)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor8)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor9)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor10)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor11)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor12)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor13)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor14)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor15)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor16)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor17)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor18)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor19)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor20)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor21)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor22)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor23)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor24)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor25)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor26)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor27)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor28)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor29)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor30)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor31)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor32)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor33)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor34)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor35)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor36)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor37)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor38)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor39)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor40)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor41)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor42)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor44)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor45)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor46)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor47)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor48)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor49)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor50)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor51)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor52)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor53)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor54)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor55)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor56)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor57)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor58)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor59)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor60)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor61)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor62)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor63)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor64)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor65)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor66)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor67)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor68)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor69)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor70)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor71)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor72)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor73)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor74)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor75)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor76)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor77)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor78)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor79)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor80)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor81)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor82)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor83)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor84)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor85)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor86)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor87)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor88)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor89)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor90)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor91)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor92)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor93)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor94)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor95)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor96)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor97)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor98)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor99)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor100)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor101)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor102)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor103)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor104)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor105)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor106)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor108)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor107)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor109)
      Me.adxExcelFunctionCategory_RealTimeData.FunctionDescriptors.Add(Me.AdxExcelFunctionDescriptor110)
      '
      'AdxExcelFunctionDescriptor1
      '
      Me.AdxExcelFunctionDescriptor1.FunctionName = "qsLastPrice"
      '
      'AdxExcelFunctionDescriptor2
      '
      Me.AdxExcelFunctionDescriptor2.FunctionName = "qsChange"
      '
      'AdxExcelFunctionDescriptor3
      '
      Me.AdxExcelFunctionDescriptor3.FunctionName = "qsPercentChange"
      '
      'AdxExcelFunctionDescriptor4
      '
      Me.AdxExcelFunctionDescriptor4.FunctionName = "qsBidPrice"
      '
      'AdxExcelFunctionDescriptor5
      '
      Me.AdxExcelFunctionDescriptor5.FunctionName = "qsBidSize"
      '
      'AdxExcelFunctionDescriptor6
      '
      Me.AdxExcelFunctionDescriptor6.FunctionName = "qsAskPrice"
      '
      'AdxExcelFunctionDescriptor7
      '
      Me.AdxExcelFunctionDescriptor7.FunctionName = "qsAskSize"
      '
      'AdxExcelFunctionDescriptor8
      '
      Me.AdxExcelFunctionDescriptor8.FunctionName = "qsTRIV"
      '
      'AdxExcelFunctionDescriptor9
      '
      Me.AdxExcelFunctionDescriptor9.FunctionName = "qsSymbol"
      '
      'AdxExcelFunctionDescriptor10
      '
      Me.AdxExcelFunctionDescriptor10.FunctionName = "qsAverageVolume10Day"
      '
      'AdxExcelFunctionDescriptor11
      '
      Me.AdxExcelFunctionDescriptor11.FunctionName = "qsAverageVolume20Day"
      '
      'AdxExcelFunctionDescriptor12
      '
      Me.AdxExcelFunctionDescriptor12.FunctionName = "qsAverageVolume30Day"
      '
      'AdxExcelFunctionDescriptor13
      '
      Me.AdxExcelFunctionDescriptor13.FunctionName = "qsAverageVolume50Day"
      '
      'AdxExcelFunctionDescriptor14
      '
      Me.AdxExcelFunctionDescriptor14.FunctionName = "qsAverageVolume90Day"
      '
      'AdxExcelFunctionDescriptor15
      '
      Me.AdxExcelFunctionDescriptor15.FunctionName = "qsAverageVolume100Day"
      '
      'AdxExcelFunctionDescriptor16
      '
      Me.AdxExcelFunctionDescriptor16.FunctionName = "qsAverageVolume365Day"
      '
      'AdxExcelFunctionDescriptor17
      '
      Me.AdxExcelFunctionDescriptor17.FunctionName = "qsStandardDeviation"
      '
      'AdxExcelFunctionDescriptor18
      '
      Me.AdxExcelFunctionDescriptor18.FunctionName = "qsRho"
      '
      'AdxExcelFunctionDescriptor19
      '
      Me.AdxExcelFunctionDescriptor19.FunctionName = "qsPerformance3YearAnnualized"
      '
      'AdxExcelFunctionDescriptor20
      '
      Me.AdxExcelFunctionDescriptor20.FunctionName = "qsPerformance5YearCumulative"
      '
      'AdxExcelFunctionDescriptor21
      '
      Me.AdxExcelFunctionDescriptor21.FunctionName = "qsPerformance3YearCumulative"
      '
      'AdxExcelFunctionDescriptor22
      '
      Me.AdxExcelFunctionDescriptor22.FunctionName = "qsPerformance5YearAnnualized"
      '
      'AdxExcelFunctionDescriptor23
      '
      Me.AdxExcelFunctionDescriptor23.FunctionName = "qsPerformance6Month"
      '
      'AdxExcelFunctionDescriptor24
      '
      Me.AdxExcelFunctionDescriptor24.FunctionName = "qsPerformance3Month"
      '
      'AdxExcelFunctionDescriptor25
      '
      Me.AdxExcelFunctionDescriptor25.FunctionName = "qsPerformance1Year"
      '
      'AdxExcelFunctionDescriptor26
      '
      Me.AdxExcelFunctionDescriptor26.FunctionName = "qsPerformance1Month"
      '
      'AdxExcelFunctionDescriptor27
      '
      Me.AdxExcelFunctionDescriptor27.FunctionName = "qsPerformance10YearAnnualized"
      '
      'AdxExcelFunctionDescriptor28
      '
      Me.AdxExcelFunctionDescriptor28.FunctionName = "qsPerformance10YearCumulative"
      '
      'AdxExcelFunctionDescriptor29
      '
      Me.AdxExcelFunctionDescriptor29.FunctionName = "qs21DayMovingAverage"
      '
      'AdxExcelFunctionDescriptor30
      '
      Me.AdxExcelFunctionDescriptor30.FunctionName = "qs200DayMovingAverage"
      '
      'AdxExcelFunctionDescriptor31
      '
      Me.AdxExcelFunctionDescriptor31.FunctionName = "qs50DayMovingAverage"
      '
      'AdxExcelFunctionDescriptor32
      '
      Me.AdxExcelFunctionDescriptor32.FunctionName = "qs52WeekHigh"
      '
      'AdxExcelFunctionDescriptor33
      '
      Me.AdxExcelFunctionDescriptor33.FunctionName = "qs52WeekHighDate"
      '
      'AdxExcelFunctionDescriptor34
      '
      Me.AdxExcelFunctionDescriptor34.FunctionName = "qs52WeekLow"
      '
      'AdxExcelFunctionDescriptor35
      '
      Me.AdxExcelFunctionDescriptor35.FunctionName = "qs52WeekLowDate"
      '
      'AdxExcelFunctionDescriptor36
      '
      Me.AdxExcelFunctionDescriptor36.FunctionName = "qsMark"
      '
      'AdxExcelFunctionDescriptor37
      '
      Me.AdxExcelFunctionDescriptor37.FunctionName = "qsIntrinsicValue"
      '
      'AdxExcelFunctionDescriptor38
      '
      Me.AdxExcelFunctionDescriptor38.FunctionName = "qsDelta"
      '
      'AdxExcelFunctionDescriptor39
      '
      Me.AdxExcelFunctionDescriptor39.FunctionName = "qsReturnOnAssetsLTM"
      '
      'AdxExcelFunctionDescriptor40
      '
      Me.AdxExcelFunctionDescriptor40.FunctionName = "qsReturnOnInvestedCapitalQTR"
      '
      'AdxExcelFunctionDescriptor41
      '
      Me.AdxExcelFunctionDescriptor41.FunctionName = "qsName"
      '
      'AdxExcelFunctionDescriptor42
      '
      Me.AdxExcelFunctionDescriptor42.FunctionName = "qsVolume"
      '
      'AdxExcelFunctionDescriptor44
      '
      Me.AdxExcelFunctionDescriptor44.FunctionName = "qsVWAP"
      '
      'AdxExcelFunctionDescriptor45
      '
      Me.AdxExcelFunctionDescriptor45.FunctionName = "qsLastTradeTime"
      '
      'AdxExcelFunctionDescriptor46
      '
      Me.AdxExcelFunctionDescriptor46.FunctionName = "qsLastTradeSize"
      '
      'AdxExcelFunctionDescriptor47
      '
      Me.AdxExcelFunctionDescriptor47.FunctionName = "qsLow"
      '
      'AdxExcelFunctionDescriptor48
      '
      Me.AdxExcelFunctionDescriptor48.FunctionName = "qsHigh"
      '
      'AdxExcelFunctionDescriptor49
      '
      Me.AdxExcelFunctionDescriptor49.FunctionName = "qsMarketplace"
      '
      'AdxExcelFunctionDescriptor50
      '
      Me.AdxExcelFunctionDescriptor50.FunctionName = "qsTick"
      '
      'AdxExcelFunctionDescriptor51
      '
      Me.AdxExcelFunctionDescriptor51.FunctionName = "qsTickVolume"
      '
      'AdxExcelFunctionDescriptor52
      '
      Me.AdxExcelFunctionDescriptor52.FunctionName = "qsSector"
      '
      'AdxExcelFunctionDescriptor53
      '
      Me.AdxExcelFunctionDescriptor53.FunctionName = "qsAlpha"
      '
      'AdxExcelFunctionDescriptor54
      '
      Me.AdxExcelFunctionDescriptor54.FunctionName = "qsYTDPercent"
      '
      'AdxExcelFunctionDescriptor55
      '
      Me.AdxExcelFunctionDescriptor55.FunctionName = "qsPreviousMark"
      '
      'AdxExcelFunctionDescriptor56
      '
      Me.AdxExcelFunctionDescriptor56.FunctionName = "qsExtrinsicValue"
      '
      'AdxExcelFunctionDescriptor57
      '
      Me.AdxExcelFunctionDescriptor57.FunctionName = "qsGamma"
      '
      'AdxExcelFunctionDescriptor58
      '
      Me.AdxExcelFunctionDescriptor58.FunctionName = "qsEnterpriseValue"
      '
      'AdxExcelFunctionDescriptor59
      '
      Me.AdxExcelFunctionDescriptor59.FunctionName = "qsReturnOnCapitalLTM"
      '
      'AdxExcelFunctionDescriptor60
      '
      Me.AdxExcelFunctionDescriptor60.FunctionName = "qsReturnOnInvestedCapital1YR"
      '
      'AdxExcelFunctionDescriptor61
      '
      Me.AdxExcelFunctionDescriptor61.FunctionName = "qsClosePrice"
      '
      'AdxExcelFunctionDescriptor62
      '
      Me.AdxExcelFunctionDescriptor62.FunctionName = "qsOpenPrice"
      '
      'AdxExcelFunctionDescriptor63
      '
      Me.AdxExcelFunctionDescriptor63.FunctionName = "qsPreviousClose"
      '
      'AdxExcelFunctionDescriptor64
      '
      Me.AdxExcelFunctionDescriptor64.FunctionName = "qsTWAP"
      '
      'AdxExcelFunctionDescriptor65
      '
      Me.AdxExcelFunctionDescriptor65.FunctionName = "qsDescription"
      '
      'AdxExcelFunctionDescriptor66
      '
      Me.AdxExcelFunctionDescriptor66.FunctionName = "qsPreMarketLast"
      '
      'AdxExcelFunctionDescriptor67
      '
      Me.AdxExcelFunctionDescriptor67.FunctionName = "qsPreMarketChange"
      '
      'AdxExcelFunctionDescriptor68
      '
      Me.AdxExcelFunctionDescriptor68.FunctionName = "qsPreMarketPercentChange"
      '
      'AdxExcelFunctionDescriptor69
      '
      Me.AdxExcelFunctionDescriptor69.FunctionName = "qsPostMarketPercentChange"
      '
      'AdxExcelFunctionDescriptor70
      '
      Me.AdxExcelFunctionDescriptor70.FunctionName = "qsPreMarketTradeTime"
      '
      'AdxExcelFunctionDescriptor71
      '
      Me.AdxExcelFunctionDescriptor71.FunctionName = "qsPostMarketTradeTime"
      '
      'AdxExcelFunctionDescriptor72
      '
      Me.AdxExcelFunctionDescriptor72.FunctionName = "qsBeta"
      '
      'AdxExcelFunctionDescriptor73
      '
      Me.AdxExcelFunctionDescriptor73.FunctionName = "qsShortSaleRestriction"
      '
      'AdxExcelFunctionDescriptor74
      '
      Me.AdxExcelFunctionDescriptor74.FunctionName = "qsImpliedVolatility"
      '
      'AdxExcelFunctionDescriptor75
      '
      Me.AdxExcelFunctionDescriptor75.FunctionName = "qsMarkChangePercent"
      '
      'AdxExcelFunctionDescriptor76
      '
      Me.AdxExcelFunctionDescriptor76.FunctionName = "qsBidImpliedVolatility"
      '
      'AdxExcelFunctionDescriptor77
      '
      Me.AdxExcelFunctionDescriptor77.FunctionName = "qsTheta"
      '
      'AdxExcelFunctionDescriptor78
      '
      Me.AdxExcelFunctionDescriptor78.FunctionName = "qsReturnOnCapital"
      '
      'AdxExcelFunctionDescriptor79
      '
      Me.AdxExcelFunctionDescriptor79.FunctionName = "qsReturnOnEquityLTM"
      '
      'AdxExcelFunctionDescriptor80
      '
      Me.AdxExcelFunctionDescriptor80.FunctionName = "qsPost"
      '
      'AdxExcelFunctionDescriptor81
      '
      Me.AdxExcelFunctionDescriptor81.FunctionName = "qsCurrency"
      '
      'AdxExcelFunctionDescriptor82
      '
      Me.AdxExcelFunctionDescriptor82.FunctionName = "qsDividend"
      '
      'AdxExcelFunctionDescriptor83
      '
      Me.AdxExcelFunctionDescriptor83.FunctionName = "qsYield"
      '
      'AdxExcelFunctionDescriptor84
      '
      Me.AdxExcelFunctionDescriptor84.FunctionName = "qsExDiv"
      '
      'AdxExcelFunctionDescriptor85
      '
      Me.AdxExcelFunctionDescriptor85.FunctionName = "qsEarningsPerShare"
      '
      'AdxExcelFunctionDescriptor86
      '
      Me.AdxExcelFunctionDescriptor86.FunctionName = "qsPERatio"
      '
      'AdxExcelFunctionDescriptor87
      '
      Me.AdxExcelFunctionDescriptor87.FunctionName = "qsPBRatio"
      '
      'AdxExcelFunctionDescriptor88
      '
      Me.AdxExcelFunctionDescriptor88.FunctionName = "qsSharesOutstanding"
      '
      'AdxExcelFunctionDescriptor89
      '
      Me.AdxExcelFunctionDescriptor89.FunctionName = "qsMarketCap"
      '
      'AdxExcelFunctionDescriptor90
      '
      Me.AdxExcelFunctionDescriptor90.FunctionName = "qsExchange"
      '
      'AdxExcelFunctionDescriptor91
      '
      Me.AdxExcelFunctionDescriptor91.FunctionName = "qsPostMarketLast"
      '
      'AdxExcelFunctionDescriptor92
      '
      Me.AdxExcelFunctionDescriptor92.FunctionName = "qsPostMarketChange"
      '
      'AdxExcelFunctionDescriptor93
      '
      Me.AdxExcelFunctionDescriptor93.FunctionName = "qsPreMarketVolume"
      '
      'AdxExcelFunctionDescriptor94
      '
      Me.AdxExcelFunctionDescriptor94.FunctionName = "qsIndustry"
      '
      'AdxExcelFunctionDescriptor95
      '
      Me.AdxExcelFunctionDescriptor95.FunctionName = "qsPostMarketVolume"
      '
      'AdxExcelFunctionDescriptor96
      '
      Me.AdxExcelFunctionDescriptor96.FunctionName = "qsRSquared"
      '
      'AdxExcelFunctionDescriptor97
      '
      Me.AdxExcelFunctionDescriptor97.FunctionName = "qsSubIndustry"
      '
      'AdxExcelFunctionDescriptor98
      '
      Me.AdxExcelFunctionDescriptor98.FunctionName = "qsImpliedVolatilityChange"
      '
      'AdxExcelFunctionDescriptor99
      '
      Me.AdxExcelFunctionDescriptor99.FunctionName = "qsOpenInterest"
      '
      'AdxExcelFunctionDescriptor100
      '
      Me.AdxExcelFunctionDescriptor100.FunctionName = "qsMarkChange"
      '
      'AdxExcelFunctionDescriptor101
      '
      Me.AdxExcelFunctionDescriptor101.FunctionName = "qsAskImpliedVolatility"
      '
      'AdxExcelFunctionDescriptor102
      '
      Me.AdxExcelFunctionDescriptor102.FunctionName = "qsVega"
      '
      'AdxExcelFunctionDescriptor103
      '
      Me.AdxExcelFunctionDescriptor103.FunctionName = "qsReturnOnEquity"
      '
      'AdxExcelFunctionDescriptor104
      '
      Me.AdxExcelFunctionDescriptor104.FunctionName = "qsReturnOnAssets"
      '
      'AdxExcelFunctionDescriptor105
      '
      Me.AdxExcelFunctionDescriptor105.FunctionName = "qsEarningsQuarterEnd"
      '
      'AdxExcelFunctionDescriptor106
      '
      Me.AdxExcelFunctionDescriptor106.FunctionName = "qsOptionSymbol"
      '
      'AdxExcelFunctionDescriptor108
      '
      Me.AdxExcelFunctionDescriptor108.FunctionName = "OptionSymbolConvert"
      '
      'AdxExcelFunctionDescriptor107
      '
      Me.AdxExcelFunctionDescriptor107.FunctionName = "qsPanel"
      '
      'AdxExcelFunctionDescriptor109
      '
      Me.AdxExcelFunctionDescriptor109.FunctionName = "qsNextEarningsDate"
      '
      'AdxExcelFunctionDescriptor110
      '
      Me.AdxExcelFunctionDescriptor110.FunctionName = "IsProcessRunning"
      '
      'XLLBrokersAdditionalModule
      '
      Me.ModuleName = "XLLBrokersAdditionalModule"

   End Sub
   Friend WithEvents AdxExcelFunctionDescriptor1 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor2 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor3 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor4 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor5 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor6 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor7 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor8 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor9 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor10 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor11 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor12 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor13 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor14 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor15 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor16 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor17 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor18 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor19 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor20 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor21 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor22 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor23 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor24 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor25 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor26 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor27 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor28 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor29 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor30 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor31 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor32 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor33 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor34 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor35 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor36 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor37 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor38 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor39 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor40 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor41 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor42 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor44 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor45 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor46 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor47 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor48 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor49 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor50 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor51 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor52 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor53 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor54 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor55 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor56 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor57 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor58 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor59 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor60 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor61 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor62 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor63 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor64 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor65 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor66 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor67 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor68 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor69 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor70 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor71 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor72 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor73 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor74 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor75 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor76 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor77 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor78 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor79 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor80 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor81 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor82 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor83 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor84 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor85 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor86 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor87 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor88 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor89 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents adxExcelFunctionCategory_RealTimeData As AddinExpress.MSO.ADXExcelFunctionCategory
   Friend WithEvents AdxExcelFunctionDescriptor90 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor91 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor92 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor93 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor94 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor95 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor96 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor97 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor98 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor99 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor100 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor101 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor102 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor103 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor104 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor105 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor106 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor108 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor107 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor109 As AddinExpress.MSO.ADXExcelFunctionDescriptor
   Friend WithEvents AdxExcelFunctionDescriptor110 As AddinExpress.MSO.ADXExcelFunctionDescriptor


End Class
