''' <summary>
''' Holds one Friend instance of each library's global object; GSupportedChipType reads default
''' chips through the device one.
''' </summary>
Module UpgradeSupport
    Friend GSDGlobal_definst As New GSDGlobal
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal
    Friend GDataGDGlobal_definst As New GData.GDGlobal
    Friend GDeviceGDevGlobal_definst As New GDevice.GDevGlobal
    Friend GUIGUIGlobal_definst As New GUI.GUIGlobal
    Friend GSafeGSGlobal_definst As New GSafe.GSGlobal
End Module
