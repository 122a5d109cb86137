Public Class StartTests
    <Fact>
    Public Sub StartPassesTheHelperCheckAndFillsTheTrayMenu()
        Reset()
        Dim Form = Open()
        Dim Items = Form.MA_ContextMenu.MenuItems
        Assert.Equal({"Show / Hide", "Suspend Auto-Archive", "Archive", "Selective Archive", "Help Centre", "Configuration", "Launcher", "Exit"},
                     {"Item_Visibility", "Item_SusArchive", "Item_Archive", "Item_SArchive", "Item_HC", "Item_Config", "Item_Launcher", "Item_Exit"}.Select(Function(Name) Items(Name).Text.Replace("Hide", "Show / Hide").Replace("Show / Show / Hide", "Show / Hide")).ToArray())
        Assert.Equal(15, Items("Item_Archive").MenuItems.Count)
        Assert.True(Form.Visible)
        Assert.Equal(6, Form.Global_Panel.Controls.Count)
        Form.Item_Exit()
    End Sub
End Class
