<%@ Page Title="" Language="vb" AutoEventWireup="false" CodeBehind="SearchPatients.aspx.vb" MasterPageFile="~/OP/OPHome.master" Inherits="OP_SearchPatients" %>



<asp:Content ID="Content4" ContentPlaceHolderID="Masterhead" runat="Server">
    <script src="SearchPatients.aspx.js" language="javascript"
        type="text/javascript"></script>
    <style type="text/css">
        .divLoadStatus {
            display: none;
            position: fixed;
            top: 20%;
            left: 40%;
            z-index: 1000001;
            background-color: #fff;
            width: 300px;
            height: 80px;
            line-height: 80px;
            text-align: center;
            border: solid 1px #000;
        }
        .divprint {
            margin-left: 40%;
            width: 70px;
            height: 23px;
            padding-top: 7px;
            margin-bottom: 7px;
            float: initial;
        }
    </style>

    <script type="text/javascript">
        $(document).ready(function () {

            window.parent.postMessage('ChangeHeader.Operational Information Desk', '*');

            //hoF
            if ('<%=Session("HoCode")%>.toString()'.length > 0) {
                    var HCode = '<%=Session("HoCode").ToString()%>';

                $("#hdnHoCode").val(HCode);
            }

            //doF
            if ('<%=Session("HoCode")%>' != "")
                bindDoctorBoard();
            //End

        })
        

        $(document).ready(function () {

            window.parent.postMessage('ChangeHeader.Operational Information Desk', '*');

            //hoF
            if ('<%=Session("HoCode")%>.toString()'.length > 0) {
                    var HCode = '<%=Session("HoCode").ToString()%>';

                $("#hdnHoCode").val(HCode);
            }

            //doF
            if ('<%=Session("HoCode")%>' != "")
                bindDoctorBoard();
            //End

        })

       
        $(document).ready(function () {
            //hoF

            if ('<%=Session("HoCode")%>.toString()'.length > 0) {
                    var HCode = '<%=Session("HoCode").ToString()%>';

                $("#hdnHoCode").val(HCode);
            }


            //doF
            if ('<%=Session("HoCode")%>' != "")
                bindDoctorBoard();
            //End

            $("iframe", window.parent.parent.document).attr('height', '999px');
            var PatientRecord = '<%=HttpUtility.JavaScriptStringEncode(Request("DoCode"))%>';

            if ($("#txtSearchPatientID").focus()) {
                if ($("#txtSearchPatientID").val() != '') {
                    $("#btnSearch").click();
                }
            }

        });

        $(document).on("click", '.reschedule', function () {
            window.open('Reschedule.aspx?NewMode=1&UMRNO=' + $(this).attr('data-ptno'), 'Reschedule', 'width=700px,height=550px,menubar=no,status=no,titlebar=no,scrollbars=no,resizable=no,top=0,left=400');
        });

        $(document).on("keydown", '#txtSearchPatientID,#txtSearchFullName,#txtSearchDOB,#txtSearchEmail,#txtSearchNationality,#txtAddress,#txtSearchMobile,#txtSearchNationalID,#txtSearchServiceNum', function (e) {

            if (e.keyCode == 13) {
                $('#btnSearch').click();
            }

        });
        $(document).on("keydown", '#txtSearchGender', function (e) {
            if ($(window).width() < 1024) {
                if (e.keyCode == 13) {
                    setTimeout(function () {

                        $('#dtDOB_OP_Create').val();
                    }, 1000);
                }
            }
            else {
                if (e.keyCode == 13) {

                    var dobofpatient = $('#dtDOB_OP_Create').val();
                    $('#btnSearch').click();
                }

            }

        });
        $(document).on("keypress", '#txtSearchDOB', function (e) {

            $('#txtSearchDOB').datepicker({

                changeYear: true,
                changeMonth: true,
                yearRange: '1900:+9',
                dateFormat: 'dd/mm/yy',
                
                onSelect: function (date) {

                    var dateFormat = $(this).datepicker("option", "dateFormat");
                    var pdate = new Date($.datepicker.parseDate(dateFormat, date));

                },

            });
        });


        $(document).on("click", '.visit', function () {
            var ptno = $(this).attr('data-ptno');
            window.open('AttachRAD.aspx?PtNo=' + ptno, 'AttachRAD', 'width=600px,height=550px,menubar=no,status=no,titlebar=no,scrollbars=no,resizable=no,top=0,left=500');
        });
        //view Clicked
        $(document).on("click", '.view', function () {
            var ptno = $(this).attr('data-ptno');
            window.parent.postMessage('searchpatient.PatientClick' + '!' + ptno, '*');


        });


        function ShowPrint(sender) {
            setTimeout(function () {

                $('#dtDOB_OP_Create').val();
            }, 1000);


            var PtNO = $(sender).attr('id');
            $(".pediatricwristband").show();
            $("#txtMRno1").val(PtNO);

            $('#trSum').click();
            $('#divPrintWristBand').dialog({
                width: 50,
                height: 130,
                resizable: false,
                title: "Print",
                autoOpen: false,
                show: 'slide',
                open: function () {
                    $("#btnpediatric").focus();
                },
                close: function () {

                }

            });
            $(".ui-dialog-titlebar-close").removeClass('ui-dialog-titlebar-close');
            $("#divPrintWristBand").dialog('open');
        }

         
        $(document).on("keydown", '#txtSearchGender', function (e) {
            if ($(window).width() < 1024) {
                if (e.keyCode == 13) {
                   
                }
            }
             else {
                 if (e.keyCode == 13) {
                     if ($('#txtSearchDOB').val() !== "") {
                         var dobofpatient = $('#txtSearchDOB').val();

                         var date = new Date();
                         var day = date.getDate();
                         var month = date.getMonth() + 1;
                         var year = date.getFullYear();
                         if (day < 10) day = "0" + day;
                         if (month < 10) month = "0" + month;
                         var today = day + "/" + month + "/" + year;
                         var todaydate = new Date(new Date().getFullYear(), parseInt(new Date().getMonth()), new Date().getDate());

                         var datenow = todaydate;

                         var date_of_birth = new Date($('#txtSearchDOB').val());
                         var startday = parseInt(date_of_birth.getDate());
                         var startMonth = parseInt(date_of_birth.getMonth());
                         var startyear = parseInt(date_of_birth.getFullYear());
                         var startdate = new Date(startyear, startMonth, startday);

                         var dobbirthday;
                         dobbirthday = startdate.getDate() + '/' + parseInt(startdate.getMonth() + 1) + '/' + startdate.getFullYear();
                        
                         var paientvisitcreate;
                         paientvisitcreate = Date.parse(dobofpatient);

                         var paientvisitcreateenddate;
                         paientvisitcreateenddate = Date.parse(today);
                         var minDay = new Date(date_of_birth.getFullYear() + 12, date_of_birth.getMonth(), date_of_birth.getDate());
                        
                         if (datenow < minDay) {

                             $("#divMessage").html(" Patient cannot be OP created");
                             $('#divMessage').dialog({
                                 width: 350,
                                 height: 160,
                                 resizable: false,
                                 title: "Alert",
                                 modal: true,
                                 open: function () {
                                     $('#dtDOB_OP_Create').focus()

                                     $('#datepicker').dialog('close');
                                     $('#dtDOB_OP_Create').focus();


                                 },

                                 close: function () {
                                     location.reload();
                                 },
                                 buttons: {
                                     Ok: function () {
                                       
                                         $(this).dialog("close");


                                     }
                                 }
                             });
                             $(".ui-dialog-titlebar-close").removeClass('ui-dialog-titlebar-close');
                             return;
                         }

                     }
                     $('#btnSearch').click();
                 }

             }

         });

            //PatientSearch
            $(document).on("click", '#btnSearch', function () {

            if ($(window).width() < 1024) {


                if ($(window).width() < 1024) {

                    if ($('#txtSearchDOB').val() !== "") {
                        var dobofpatient = $('#txtSearchDOB').val();

                        var date = new Date();
                        var day = date.getDate();
                        var month = date.getMonth() + 1;
                        var year = date.getFullYear();
                        if (day < 10) day = "0" + day;
                        if (month < 10) month = "0" + month;
                        var today = day + "/" + month + "/" + year;

                        var StartDate = $('#txtSearchDOB').val();
                    var EndDate = today;

                    var todaydate = new Date(new Date().getFullYear(), parseInt(new Date().getMonth()), new Date().getDate());

                    var datenow = todaydate;


                    var date_of_birth = new Date($('#txtSearchDOB').val());
                    var startday = parseInt(date_of_birth.getDate());
                    var startMonth = parseInt(date_of_birth.getMonth());
                    var startyear = parseInt(date_of_birth.getFullYear());
                    var startdate = new Date(startyear, startMonth, startday);


                    var dobbirthday;
                    dobbirthday = startdate.getDate() + '/' + parseInt(startdate.getMonth() + 1) + '/' + startdate.getFullYear();
                        

                        var paientvisitcreate;
                        paientvisitcreate = Date.parse(StartDate);

                    var paientvisitcreateenddate;
                    paientvisitcreateenddate = Date.parse(EndDate);


                    var minDay = new Date(date_of_birth.getFullYear() + 12, date_of_birth.getMonth(), date_of_birth.getDate());

                    if (datenow < minDay) {

                        $("#divMessage").html(" Patient cannot be OP created");
                        $('#divMessage').dialog({
                            width: 350,
                            height: 160,
                            resizable: false,
                            title: "Alert",
                            modal: true,
                            open: function () {
                                $('#dtDOB_OP_Create').focus()

                                $('#datepicker').dialog('close');
                                $('#dtDOB_OP_Create').focus();


                            },

                            close: function () {
                                location.reload();
                            },
                            buttons: {
                                Ok: function () {

                                   
                                    $(this).dialog("close");


                                }
                            }
                        });
                        $(".ui-dialog-titlebar-close").removeClass('ui-dialog-titlebar-close');
                        return;
                    }

                }
             

                } 

            }
               
            });
          
            ////Functionality to Clear All 
        $(document).on("click", '#btnClear', function () {
                 
            $('#txtSearchFullName').val('');
            $('#txtSearchDOB').val('');
            $('#txtSearchEmail').val('');
            $('#txtSearchNationality').val('');
            $('#txtAddress').val('');
            $('#txtSearchMobile').val('');
            $('#txtSearchNationalID').val('');
            $('#txtSearchServiceNum').val('');
            $('#txtSearchPatientID').val(''); 
        });

        //Functionality to Clear height dupli 
        $(document).on("click", '#btnClear', function () {
            $('#grdPatients').find('tr').each(function () {
                $(this).css('height', '');
                $(this).css('width', '');
            });
        });

        $(document).on("click", '#btnSearch', function () {

            $('#grdPatients').find('tr').each(function () {
                $(this).css('height', '');
                $(this).css('width', '');
            });
        });

        $(document).ready(function () {


            window.parent.postMessage('ChangeHeader.Operational Information Desk', '*');

            $('#txtSearchPatientID').on('blur', function (e) {

                var PatientID = $('#txtSearchPatientID').val();
                if (PatientID != "") {

                    

                }
            });
            $('#txtSearchPatientID').on('paste', function (event) {

                var PatientID = $('#txtSearchPatientID').val();


            });
        });

        $(document).on("keydown", '#txtSearchFullName', function (e) {

            if (e.keyCode == 13) {

            }

        });

        function ClearSearch() {
            $('#<%=btnClear.ClientID%>').click();
        }


      



    </script>
</asp:Content>


<asp:Content ID="Content2" ContentPlaceHolderID="DoctorContentPlaceHolder" runat="Server">
    <div id="content">
        <div id="main">

            <input type="hidden" id="txtMRno1"/>
            <div class=" LGBorder" id="AppSearch" runat="server" style="height: 69px;width: 100%;box-sizing: border-box;padding: 8px;">
                <asp:UpdatePanel ID="UpdatePanel1" runat="server">
                    <ContentTemplate>
                        <div style="width: 86%;">
                            <input class="AppSearchText EnableSelection" id="txtSearchPatientID" name="txtPatientID" type="text" runat="server"
                                maxlength="10" placeholder="Patient ID" pasteable="true" style="width: 20%" />
                            <input class="AppSearchText EnableSelection" id="txtSearchMobile" name="txtSearchMobile" pasteable="true" type="text" runat="server"
                                maxlength="25" placeholder="Mobile" onkeypress="return numPlusOnly(event);" style="width: 20%" />
                            <input class="AppSearchText EnableSelection" id="txtSearchFullName" pasteable="true" type="text" 
                                runat="server" maxlength="40" placeholder="Patient Name" onkeypress="return ValidAlphabet(event);" style="width: 20%;
                                margin-top: 3px;" />
                            <input class="AppSearchText EnableSelection" id="txtAddress" pasteable="true" type="text" runat="server"
                                maxlength="40" placeholder="Patient Address" style="width: 20%;
                                margin-top: 3px;" />
                            <input class="AppSearchText EnableSelection" id="txtSearchGender" pasteable="true" type="text" runat="server"
                                placeholder="M/F/T/O" maxlength="1" onkeypress="return ValidAlphabet(event);" style="width: 5%; margin-top: 3px;
                                text-transform: uppercase;" />
                            <input class="AppSearchText EnableSelection" id="txtSearchDOB" pasteable="true" type="text" runat="server"
                                maxlength="10" placeholder="DOB [dd/mm/yyyy]" style="width: 9%; margin-top: 3px;" />
                            <input class="AppSearchText EnableSelection" id="txtSearchEmail" pasteable="true" type="text" runat="server"
                                placeholder="Email" maxlength="70" style="width: 20%; margin-top: 3px;" />
                            <input class="AppSearchText EnableSelection" id="txtSearchNationality" pasteable="true" type="text" runat="server"
                                maxlength="20" placeholder="Nationality" onkeypress="return alphabetOnly(event);"
                                style="width: 20%;
                                margin-top: 3px;" />                                                  

                                 <input class="AppSearchText EnableSelection" id="txtSearchNationalID" pasteable="true" type="text" runat="server"
                                maxlength="20" placeholder="National ID" onkeypress="return ValidAlphabet(event);" style="width: 20%;
                                margin-top: 3px;" />
                                 <input class="AppSearchText EnableSelection" id="txtSearchServiceNum" pasteable="true" type="text" runat="server"
                                maxlength="20" placeholder="Service#" onkeypress="return ValidAlphabet(event);" style="width: 20%;
                                margin-top: 3px;" />
                            <button id="btnSearch" runat="server" type="submit" accesskey="R" style="margin-top: 2px;
                                width: 100px;height:28px;  " class="NewButton">
                                Search[Alt+R]</button>
                            <button id="btnClear" type="button" accesskey="C" runat="server" style="margin-top: 2px;height:28px;
                                width: 100px;  " class="NewButton">
                                Clear[Alt+C]</button>
                        </div>
                    </ContentTemplate>
                </asp:UpdatePanel>
            </div>
            <asp:UpdateProgress ID="divLoadMessage" runat="server">
                <ProgressTemplate>
                    <div class="divLoadStatus">
                        Processing.. Please Wait...</div>
                </ProgressTemplate>
            </asp:UpdateProgress>
            <div id="divMessage" class="divLoadStatus" style="display: none">
            </div>
            <asp:UpdatePanel ID="UpdatePanel2" runat="server">
                <ContentTemplate>
                    <div id="SearchListDiv" runat="server" style="display: none; height: 100%;">
                       <asp:HiddenField ID="hfBrPatientID" runat="server" ClientIDMode="Static" />
                       <input type="hidden" id ="hdnHoCode" name ="hdnHoCode"/>

                        <asp:GridView ID="grdPatients" runat="server"
                            CssClass="CommonTable dataTable" AllowSorting="true" AutoGenerateColumns="false"
                            BorderStyle="None" CellSpacing="0" CellPadding="4" AllowPaging="true" PageSize="10"
                            GridLines="None" Width="100%">
                            <AlternatingRowStyle CssClass="" />
                            <RowStyle CssClass="" />
                            <HeaderStyle CssClass="" />
                            <PagerSettings Mode="NumericFirstLast" FirstPageText="First" NextPageText="Next"
                                PreviousPageText="Prev." LastPageText="Last" />
                            <PagerStyle CssClass="pgr" />
                            <Columns>
                                <asp:BoundField DataField="PtNo" HeaderText="Patient ID" HeaderStyle-HorizontalAlign="Left"
                                    ItemStyle-HorizontalAlign="Left" />
                                <asp:TemplateField HeaderText="Patient Name" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left"
                                    ItemStyle-CssClass="PInfoTd MaxChar">
                                    <ItemTemplate>
                                            <img id="imgPatient" class="PLink" style="width: 20px;" src='<%# IIf(Eval("PTPHOTO").ToString() = "", "../Img/nophoto.png", Eval("Photo") & Eval("PTPHOTO")) %>'
                                                data-ptno='<%# Eval("PtNo") %>' />
                                            <asp:Label ID="lblPatientName" runat="server" Text='<%# Eval("PtFullName") %>'></asp:Label>
                                       <asp:HiddenField ID="hfPtNo" runat="server" Value='<%# Eval("PtNo") %>' />
                                            <input type="hidden" id="hdnpatFlag" runat="server" value='<%# Eval("PTC_PTFLAG") %>' />
                                             </ItemTemplate>
                                </asp:TemplateField>
                                <asp:BoundField DataField="AddressAll" HeaderText="Address" HeaderStyle-HorizontalAlign="Left" ItemStyle-CssClass="clsAddress" ItemStyle-HorizontalAlign="Left" ></asp:BoundField>

                                <asp:BoundField DataField="PtGender" HeaderText="Gender" HeaderStyle-HorizontalAlign="Left"
                                    ItemStyle-HorizontalAlign="Left"  >
                                </asp:BoundField>
                                <asp:BoundField DataField="PtDOB" HeaderText="DOB" HeaderStyle-HorizontalAlign="Left"
                                    ItemStyle-HorizontalAlign="Left">
                                </asp:BoundField>


                                <asp:BoundField DataField="PtMobile" HeaderText="Mobile No" HeaderStyle-HorizontalAlign="Left"
                                    ItemStyle-HorizontalAlign="Left">
                                </asp:BoundField>

                                <asp:BoundField DataField="PtEmail" HeaderText="Email" HeaderStyle-HorizontalAlign="Left"
                                     ItemStyle-HorizontalAlign="Left">
                                </asp:BoundField>


                                <asp:BoundField DataField="PtNationality" HeaderText="Nationality" HeaderStyle-HorizontalAlign="Left"
                                     ItemStyle-HorizontalAlign="Left">
                                </asp:BoundField>

                                <asp:BoundField DataField="PtNationalId" HeaderText="National ID" HeaderStyle-HorizontalAlign="Left"
                                     ItemStyle-HorizontalAlign="Left">
                                </asp:BoundField>
                                <asp:BoundField DataField="PtServiceNo" HeaderText="Service Number" HeaderStyle-HorizontalAlign="Left"
                                     ItemStyle-HorizontalAlign="Left">
                                </asp:BoundField>

                               
                                <asp:TemplateField HeaderText="" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left">
                                        <ItemTemplate>
                                                <img id="imgPatFlag"  src='../img/treatindication.png' class="PatFlag"  <%# IIf(Eval("PTC_PTFLAG").ToString() = "Y", "", "style='display:none;'")%> />                                       
                                            </ItemTemplate>
                                         </asp:TemplateField> 

                              <asp:TemplateField HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left">
                                         <ItemTemplate>
                                            <asp:ImageButton ID="BtnVisit" style="margin-top: 1%;" data-ptno='<%# Eval("PtNo") %>'
                                                ImageUrl="~/img/visit.png" ToolTip='Click to add visit' class="NewButton visit" runat="server" />
                                           
                                        </ItemTemplate>
                                     </asp:TemplateField> 

                              <asp:TemplateField HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left">
                                         <ItemTemplate>
                                            <asp:ImageButton ID="BtnPR" style="margin-top: 0px;" data-ptno='<%# Eval("PtNo") %>'
                                                ImageUrl="~/img/search.png" ToolTip='View Medical Record' class="NewButton view" runat="server" Visible = "false"/>
                                           
                                        </ItemTemplate>
                                     </asp:TemplateField> 

                                <asp:TemplateField HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left">
                                         <ItemTemplate>
                                               <asp:ImageButton ID="btnPrint"  style="width: 16px;margin-top: 1%;"
                                                class="NewButton"  ImageUrl="../img/print.png" ToolTip="Wristband" runat="server" />
                                             </ItemTemplate>
                                     </asp:TemplateField> 

                            </Columns>
                        </asp:GridView>
                        </div>
                    </ContentTemplate>
                <Triggers>
                    <asp:AsyncPostBackTrigger ControlID="btnSearch" EventName="ServerClick" />
                    <asp:AsyncPostBackTrigger ControlID="btnClear" EventName="ServerClick" />
                </Triggers>
            </asp:UpdatePanel>            
        </div>
    </div>

      <div title="Print Details" id="divPrintWristBand" style="display: none">
            <asp:UpdatePanel ID="upPrint" runat="server">
                <ContentTemplate>
                    <table style="width: 100%; margin-top: 10px; height: 100px">
                        <tr id="trSum" runat="server" >
                            <td>Pediatric's Wristband
                            </td>
                            <td align="center" valign="middle" style="cursor: pointer">
                                <div id="btnpediatric" class="mouse-visible divprint ">
                                      <img src="../img/print.png" class="ButtonImg" />Print
                                </div>
                            </td>
                        </tr>
                </table>
                </ContentTemplate>
            </asp:UpdatePanel>
         
        </div>





</asp:Content>
