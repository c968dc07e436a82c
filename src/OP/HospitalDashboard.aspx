<%@ Page Language="VB" AutoEventWireup="false" Inherits="OP_HospitalDashboard" CodeBehind="HospitalDashboard.aspx.vb" %>

<!DOCTYPE html>
<html>
<head runat="server">
    <title>Ellíder :: Easy Billing Hosptial Management System</title>

    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />

    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />

    <link href="../CSS/jquery-DT-pagination.css" rel="stylesheet" type="text/css" />

    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet" type="text/css" />

    <script src="../node_modules/jquery/jquery.min.js" type="text/javascript"></script>
    <script src="../node_modules/jquery-ui-dist/jquery-ui.min.js" type="text/javascript"></script>

    <script type="text/javascript">

        $(document).ready(function () {

            $('#txtSelectedDate').datepicker({
                dateFormat: "dd M yyyy",
                currentDate: '<%=Date.Today.ToString("dd MMM yyyy")%>'});

            $('#txtSelectedDate').val('<%=Date.Today.ToString("dd-MM-yyyy")%>');

            $("#btnPrevDate").click(function () {
                var selectedDate = $.datepicker.parseDate("dd-mm-yy", $('#txtSelectedDate').val());
                selectedDate.setDate(selectedDate.getDate() - 1);
                $('#txtSelectedDate').val($.datepicker.formatDate("dd-mm-yy", new Date(selectedDate)));
                $("#btntxtSelectedDateHidden").click();
            });
            $("#btnNextDate").click(function () {
                var selectedDate = $.datepicker.parseDate("dd-mm-yy", $('#txtSelectedDate').val());
                selectedDate.setDate(selectedDate.getDate() + 1);
                $('#txtSelectedDate').val($.datepicker.formatDate("dd-mm-yy", new Date(selectedDate)));
                $("#btntxtSelectedDateHidden").click();
            });

            $('#txtSelectedDate').datepicker().change(function () {
                $("#btntxtSelectedDateHidden").click();
            });

            $(function () {

                function log(message) {
                    $("<div>").text(message).prependTo("#log");
                    $("#log").scrollTop(0);
                }

                $("#lstBilling  #ltChiefComplaint-<%=Session("HoCode")%>").autocomplete({

                    source: "../Services/SearchTermService.svc/GetComplaint",
                    minLength: 2,
                    select: function (event, ui) {
                        log(ui.item ? "Selected: " + ui.item.value + " = " + ui.item.Id :
                            "Noting selected, input blank?");
                        $(this).val(ui.item.value);
                        $("#lstBilling #ltChiefComplaintID-<%=Session("HoCode")%>").val(ui.item.Id);
                        return false;
                    }
                });

                //*************************LabTest***********************************

                $("#lstBilling  #ulLabTest-<%=Session("HoCode")%> .eachLabTest .eachLabTestName").autocomplete({

                    source: "../Services/SearchTermService.svc/GetLabTestNames",
                    minLength: 2,
                    select: function (event, ui) {
                        log(ui.item ? "Selected: " + ui.item.value + " = " + ui.item.Id :
                            "Noting selected, input blank?");
                        $(this).val(ui.item.value);
                        $(this).parent().attr('id', 'lt-' + ui.item.Id);
                        return false;
                    }
                });



                //******************MedicationPage****************************************

                $("#lstBilling  #ulMedicationList-<%=Session("HoCode")%> .eachMedication .eachMedicationName").autocomplete({

                    source: "../Services/SearchTermService.svc/GetMedication",
                    minLength: 3,
                    select: function (event, ui) {
                        log(ui.item ? "Selected: " + ui.item.value + " = " + ui.item.Id :
                            "Noting selected, input blank?");
                        $(this).val(ui.item.value);
                        $(this).parent().attr('id', 'mn-' + ui.item.Id);
                        return false;
                    }
                });


                $("#lstBilling #ulMedicationList-<%=Session("HoCode")%>").on("click", ".eachMedication .eachMedicationName", function () {
                    var thisValue = $(this).val();
                    $(this).parent().autocomplete({
                        source: '../Services/HospitalService.asmx/GetMedication',
                        minLength: 3,
                        select: function (event, ui) {
                            log(ui.item ? "Selected: " + ui.item.value + " = " + ui.item.Id :
                                "Noting selected, input blank?");
                            $(this).find('.eachMedicationName').val(thisValue);
                            $(this).attr('id', 'mn-' + ui.item.Id);
                            return false;
                        }
                    });
                });

                //******************MedicalImaging
                $("#lstBilling  #ulMedicalImaging-<%=Session("HoCode")%> .eachMedicalImaging .eachMedicalImagingName").autocomplete({

                    source: "../Services/SearchTermService.svc/GetMedicalImaging",

                    minLength: 3,
                    select: function (event, ui) {
                        log(ui.item ? "Selected: " + ui.item.value + " = " + ui.item.Id :
                            "Noting selected, input blank?");
                        $(this).val(ui.item.value);
                        $(this).parent().attr('id', 'mi-' + ui.item.Id);

                        var objReq = $(this).parent().parent();

                        var objReqSecimg = $(objReq).closest("div").find("#ulSecondaryImages-<%=Session("HoCode")%>");

                        GetSecondaryImages(ui.item.Id, objReqSecimg);

                        return false;
                    }
                });

                //******************Secondary Images*********************

                $("#lstBilling  #ulSecondaryImages-<%=Session("HoCode")%> .eachSecondaryImaging .eachSecondaryImagingName").autocomplete({

                    source: "../Services/SearchTermService.svc/GetSecondaryMedicalImaging",

                    minLength: 3,
                    select: function (event, ui) {
                        log(ui.item ? "Selected: " + ui.item.value + " = " + ui.item.Id :
                            "Noting selected, input blank?");
                        $(this).val(ui.item.value);
                        $(this).parent().attr('id', 'mis-' + ui.item.Id);
                        return false;
                    }
                });


                //******************Theatre******************
                $("#lstBilling  #ulTheatre-<%=Session("HoCode")%> .eachTheatre .eachTheatreName").autocomplete({

                    source: "../Services/SearchTermService.svc/GetTherapeuticProcedures",
                    minLength: 2,
                    select: function (event, ui) {
                        log(ui.item ? "Selected: " + ui.item.value + " = " + ui.item.Id :
                            "Noting selected, input blank?");
                        $(this).val(ui.item.value);
                        $(this).parent().attr('id', 'tp-' + ui.item.Id);
                        return false;
                    }
                });


                //******************GeneralProcedure******************
                $("#lstBilling  #ulGeneralProcedures-<%=Session("HoCode")%> .eachGenProcedure .eachProcedureName").autocomplete({

                    source: "../Services/SearchTermService.svc/GetGeneralProcedures",
                    minLength: 2,
                    select: function (event, ui) {
                        log(ui.item ? "Selected: " + ui.item.value + " = " + ui.item.Id :
                            "Noting selected, input blank?");
                        $(this).val(ui.item.value);
                        $(this).parent().attr('id', 'gp-' + ui.item.Id);
                        return false;
                    }
                });

                //******************ClinicalProcedure******************
                $("#lstBilling  #ulClinicProcedures-<%=Session("HoCode")%> .eachClinicProcedure .eachClinicProcedureName").autocomplete({

                    source: "../Services/SearchTermService.svc/GetClinicalProcedures",
                    minLength: 2,
                    select: function (event, ui) {
                        log(ui.item ? "Selected: " + ui.item.value + " = " + ui.item.Id :
                            "Noting selected, input blank?");
                        $(this).val(ui.item.value);
                        $(this).parent().attr('id', 'cp-' + ui.item.Id);
                        return false;
                    }
                });


                //******************Alternate Medication******************
                $("#lstBilling  #ulMedicationList-<%=Session("HoCode")%> .eachMedication .eachSubAlternateMedicationName").autocomplete({

                    source: "../Services/SearchTermService.svc/GetMedication",
                    minLength: 2,
                    select: function (event, ui) {
                        log(ui.item ? "Selected: " + ui.item.value + " = " + ui.item.Id :
                            "Noting selected, input blank?");
                        $(this).val(ui.item.value);
                        $(this).parent().hide().prev().show();

                        return false;
                    }
                });
            });

        });
    </script>

</head>
<body>
    <form id="form1" runat="server">
        <%----------------------------------------ScriptManager-------------------------------------%>
        <asp:ScriptManager ID="ScriptManager1" runat="server">
        </asp:ScriptManager>
    <asp:UpdateProgress ID="updateProgress1" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus" style="top: 4px">
                    Working...Please Wait...
                </div>
            </ProgressTemplate>
        </asp:UpdateProgress>
        <%----------------------------------------ScriptManager-------------------------------------%>
        <img class="NewButton" id="btnNextDate" title="Next" src="../img/Right.png" style="vertical-align: bottom;" />
        <input id="txtSelectedDate" type="hidden" />
        <input id="txtServerDate" type="hidden" value='<%=Date.Today.ToString("dd/MM/yyyy")%>'/>
    </form>
</body>
</html>
