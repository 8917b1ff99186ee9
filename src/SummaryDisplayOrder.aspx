<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="SummaryDisplayOrder.aspx.vb"
    Inherits="EMR_SummaryDisplayOrder" %>

<%@ Import Namespace="System.Globalization" %>

<!DOCTYPE html>
<html>
<head>
    <link href="../Theme/sysatroStyle.css" rel="stylesheet" />
    <script src="../Scripts/Common.js" type="text/javascript"></script>
    <title>Visit Summary Display Order</title>
    <style type="text/css">
        
    </style>
</head>
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server"></asp:ScriptManager>
    <asp:UpdateProgress id="updateProgress1" runat="server">
        <ProgressTemplate>
            <div class="divLoadStatus" style="top: 40px">
                Working...Please Wait...
            </div>
        </ProgressTemplate>
    </asp:UpdateProgress>
        <div id="Div1" style="overflow: hidden;
            border: 1px solid #83B4D8; width: 100%;" class="LGBorder">
            <table style="border-collapse: separate; border-spacing: 5px; width: 100%; background-color:#acd6ab;">
                <tr>
                    <td style="width: 100%; height: 40px;">
                        <asp:DropDownList ID="cmbType" runat="server" Style="width:auto;min-width: 14%;">
                            <asp:ListItem Value="" Text="--Select--"></asp:ListItem>
                        </asp:DropDownList>
                        Department
                        <asp:DropDownList ID="cmbDepartment" runat="server" Style="width:auto;min-width: 14%;">
                            <asp:ListItem Value="" Text="--Select--"></asp:ListItem>
                        </asp:DropDownList>
                        <input type="button" id="btnShow" value="Show [Alt+R]" accesskey="r" class="NewButton"
                            runat="server" />
                    </td>
                </tr>
            </table>
        </div>
        <div id="divItem" style="overflow: hidden; width: 100%; padding: 10px; box-sizing: border-box;"
            class="LGBorder">
            <asp:UpdatePanel ID="updPanel1" runat="server">
                <ContentTemplate>
                    <asp:Repeater ID="rptOrder" runat="server">
                        <HeaderTemplate>
                            <table style="width: 100%;">
                                <tr>
                                    <th>Sl.No</th>
                                    <th style="text-align: left;">Name</th>
                                    <th>Display</th>
                                    <th>Print</th>
                                    <th>Order</th>
                                    <th>Weightage</th>
                                </tr>
                        </HeaderTemplate>
                        <ItemTemplate>
                            <tr class="TableData">
                                <td style="width: 2%;">
                                    <%# Convert.ToString(Container.ItemIndex + 1, CultureInfo.CurrentCulture)%>
                                    <input type="hidden" id="hdnSlno" value='<%# Convert.ToString(Container.DataItem("SDN_SLNO"), CultureInfo.CurrentCulture)%>'
                                        runat="server" />
                                </td>
                                <td style="width: 68%;">
                                    <%# Convert.ToString(Container.DataItem("TransactionName"), CultureInfo.CurrentCulture)%>
                                     <input type="hidden" id="hdnTransactionName" value='<%# Convert.ToString(Container.DataItem("TransactionName"), CultureInfo.CurrentCulture)%>'
                                        runat="server" />
                                     <input type="hidden" id="hdnMenuName" value='<%# Convert.ToString(Container.DataItem("MenuName"), CultureInfo.CurrentCulture)%>'
                                        runat="server" />
                                    <input type="hidden" id="hdnEdnType" value='<%# Convert.ToString(Container.DataItem("EDN_TYPE"), CultureInfo.CurrentCulture)%>'
                                        runat="server" />
                                </td>
                                <td style="width: 10%;">
                                    <input type="checkbox" id="chkDispStatus" runat="server" checked='<%# IIf(Container.DataItem("DispStatus") = "Y", "true", "false")%>' />
                                </td>
                                <td style="width: 10%;">
                                    <input type="checkbox" id="chkPrintStatus" runat="server" checked='<%# IIf(Container.DataItem("PrintStatus") = "Y", "true", "false")%>' />
                                </td>
                                <td style="width: 5%;">
                                    <input type="text" id="txtorder" style="width: 86%; text-align: right;" maxlength="3"
                                        onkeypress=" return numOnly(event)" value='<%# Convert.ToString(Container.DataItem("SortOrder"), CultureInfo.CurrentCulture)%>'
                                        runat="server" />
                                    <input type="text" id="txtUniqueID" style="width: 86%; text-align: right;display:none;"
                                        runat="server" value='<%# Convert.ToString(Container.DataItem("CMENU_UNIQUEID"), CultureInfo.CurrentCulture)%>' />
                                </td>
                                <td style="width: 5%;">
                                    <input type="text" id="txtWeightage" style="width: 86%; text-align: right;" maxlength="3"
                                        onkeypress=" return numOnly(event)" value='<%# Convert.ToString(IIf(Container.DataItem("SDN_WEIGHTAGE") = 0, "", Container.DataItem("SDN_WEIGHTAGE")), CultureInfo.CurrentCulture)%>'
                                        runat="server" />
                                </td>
                            </tr>
                        </ItemTemplate>
                        <FooterTemplate>
                            </table>
                        </FooterTemplate>
                    </asp:Repeater>
                </ContentTemplate>
                <Triggers>
                    <asp:AsyncPostBackTrigger ControlID="btSave" EventName="ServerClick" />
                    <asp:AsyncPostBackTrigger ControlID="btnShow" EventName="ServerClick" />
                </Triggers>
            </asp:UpdatePanel>
        <button type="button" id="btSave" runat="server" accesskey="S" class="NewButton eventSave" style="height: 30px;
            width: 100px;">
            Save[Alt+S]</button>
        <button type="button" id="btClose" onclick="window.close();" class="NewButton" accesskey="O" style="height: 30px; width: 100px;">
            Close[Alt+O]</button>
    </div>
    </form>
</body>
</html>
