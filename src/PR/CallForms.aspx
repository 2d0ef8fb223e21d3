<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="CallForms.aspx.vb" Inherits="PR_CallFroms" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title>Patient Record Forms</title>
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/StyleReport.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../css/NSStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />


    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet"
    type="text/css" />
    <link href="../ckeditor/contents.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">

        $(document).ready(function () {
            $("iframe").height($(document).height());
            $('#OperationSelector').hide();
            if ('<%=Request("CAllFrom") %>' != "IP" || '<%=Request("FormName") %>' == "QAHealthPromotion") {
                  $(parent.menu.document).find('#first').find('a:first').hide();
              }
              $.blockUI({ message: '<div style="padding:20px;font-size:18px;\"><b>Loading ... </b><img src="img/spinner1.gif" /></div>', overlayCSS: { backgroundColor: '#ffffff' }, css: { border: '2px solid black', color: 'none', 'border-radius': '12px', padding: '5px', background: '#D4DDDF', 'box-shadow': '1px 1px 30px #8c8c8c' } });
          });

          var CallFrom = '<%=Request("CallFrom") %>';
          var FormName = decodeURIComponent((location.search.match(/[?&]FormName=([^&]*)/i) || [null, ''])[1]);

          function LoadOperationDate() {
              var Params = "Ip_PtNo=®" + '<%=Request("pt_no") %>' + "®" + "CallFrom=®" + CallFrom + "®" + "FormName=®" + FormName + "®"
              $.getJSON('HttpHandlers/Pr/GetPrFacilityData.ashx',
                                            { Mode: 34, parameter: Trim(Params) }, function (data) {
                                                if (data != null) {
                                                    if (data.RecordCount > 0) {
                                                        buildOpTbl(data.OpDataTbl);
                                                    }
                                                }
                                                var Hopd = window.frames['Iframeopdate'];
                                                var PrCallFrom;
                                                var Action;
                                                var ActionId;
                                                var params;
                                                PrCallFrom = "Assessment";
                                                Action = "PatientRecordView";
                                                ActionId = 0;
                                                params = "CallFrom=§" + CallFrom;
                                                GetData(PageLoadMode.FromDb, PrCallFrom, 0, Action, ActionId, params, Hopd);
                                            });
          }
    </script>

</head>
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager2" runat="server">
    </asp:ScriptManager>
    <div style='overflow:hidden;'>

     <div id="DivPageToolBar" runat="server" style="position: absolute; float: right; right: 130px; top: 2PX;
        z-index: 10;">
        <table>
            <tr>
                <td>
                    Value prior to:
                </td>
                <td>
                    <input type="text" id="txtValuePrior" />
                </td>
                <td>
                     <input type='radio'  name='sort' Id='desc' Checked='True' />Desc 
                    <input type='radio'  name='sort' Id='asc'  />Asc
                </td>
                <td>
                    <img id="PreviousPage" alt="Previous Page" style="cursor: pointer; float: right;
                        height: 24px; margin-right: 10px; width: 24px;" title="Previous Page" src="img/PrIcons/ageBack.png" />
                    <img id="NextPage" style="cursor: pointer; float: right; height: 24px; width: 24px;"
                        src="img/PrIcons/nextPage.png" title="NextPage" alt="Next Page" />
                </td>
            </tr>
        </table>
      </div>

     <div id="OperationSelector" class="LGShadow LGBorder">
       
    
       
        <div id="OperationDateSelDiv" runat="server">
        </div>
    </div>

        <div id="PatientRecordDiv" runat="server" class="iframestylea">

        </div>
    </div>
    </form>
</body>
</html>
