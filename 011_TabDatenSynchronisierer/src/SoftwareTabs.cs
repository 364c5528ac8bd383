namespace TabDatenSynchronisierer
{
    /// <summary>
    /// Enumeration über alle Tabs in MicroMaster
    /// </summary>
    public enum SoftwareTabs { ProzessmanagerTab, vCheckTab, EdmLinkTab, RadiusKorrTab, vCheckAliconaTab,vCheckMTab, AgieModDigi };
}
