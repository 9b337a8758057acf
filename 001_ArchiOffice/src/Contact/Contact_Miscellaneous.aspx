<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Contact_Miscellaneous" %>
<html>
<head><title>Contact_Miscellaneous</title>
<script type="text/javascript" src="../Scripts/ArchiOffice.js"></script>
</head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlTB" runat="server" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
<asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
<div id="DivMisc" runat="server"></div>
<asp:Label ID="lblComments" runat="server" />
<asp:TextBox ID="txt_Comments" runat="server" />
<asp:Label ID="lblKeywords" runat="server" />
<asp:TextBox ID="txt_Keywords" runat="server" />
<asp:Label ID="lblReferred" runat="server" />
<asp:TextBox ID="txt_Referred" runat="server" />
<asp:Label ID="lblAcct" runat="server" />
<asp:TextBox ID="txt_Acct" runat="server" />
<asp:Label ID="lblAssignedTo" runat="server" />
<asp:TextBox ID="txt_AssignedTo" runat="server" />
<asp:Label ID="lblTerms" runat="server" />
<asp:TextBox ID="txt_Terms" runat="server" />
<asp:Label ID="lbl_Days" runat="server" />
<asp:Panel ID="pnlLogo" runat="server" />
<asp:Image ID="LogoPic" runat="server" />
<asp:ImageButton ID="ImgAddMain" runat="server" AlternateText="ImgAddMain" OnClientClick="return fp_PostBack('UploadDoc');" />
<asp:ImageButton ID="ImgDeleteMain" runat="server" AlternateText="ImgDeleteMain" />
<asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
<asp:TextBox ID="txt_Title" runat="server" />
<asp:TextBox ID="txt_Description" runat="server" />
<asp:ImageButton ID="bnnSave" runat="server" AlternateText="bnnSave" />
<asp:Image ID="ImgLineItemPic" runat="server" />
<asp:ImageButton ID="ImgAddLineItem" runat="server" AlternateText="ImgAddLineItem" OnClientClick="return fp_PostBack('UploadLineItemPic');" />
<asp:Label ID="Label1" runat="server" />
<asp:TextBox ID="txt_SecurityNotes" runat="server" />
<div id="DivTitle" runat="server"></div>
<asp:GridView ID="gridContactMiscellaneous" runat="server" AutoGenerateColumns="false" ShowFooter="true">
<Columns>
<asp:BoundField DataField="contacts_misc_id" HeaderText="Id" />
<asp:TemplateField HeaderText="Title"><ItemTemplate><asp:TextBox ID="txt_Title" runat="server" Text='<%# Eval("field_name") %>' /></ItemTemplate><FooterTemplate><asp:TextBox ID="txt_TitleFooter" runat="server" /></FooterTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Description"><ItemTemplate><asp:TextBox ID="txt_Description" runat="server" Text='<%# Eval("field_value") %>' /></ItemTemplate><FooterTemplate><asp:TextBox ID="txt_DescriptionFooter" runat="server" /></FooterTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Secured notes"><ItemTemplate><asp:TextBox ID="txt_SecurityNotes" runat="server" Text='<%# Eval("notes_secure") %>' /></ItemTemplate><FooterTemplate><asp:TextBox ID="txt_SecurityNotesFooter" runat="server" /></FooterTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Picture"><ItemTemplate><asp:Image ID="LogoPicLineItem" runat="server" /><asp:ImageButton ID="btnNewUpdate" runat="server" AlternateText="Change picture" /><asp:ImageButton ID="btnDelete" runat="server" AlternateText="Delete picture" /></ItemTemplate><FooterTemplate><asp:Image ID="LogoPicFooter" runat="server" /></FooterTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Save" CommandName="UpdateRow" CommandArgument='<%# Container.DataItemIndex %>' /><asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" CommandName="deleterow" /></ItemTemplate><FooterTemplate><asp:ImageButton ID="cmdInsert" runat="server" AlternateText="Add" CommandName="Insert" /></FooterTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:HiddenField ID="Hidden_Terms" runat="server" />
<asp:FileUpload ID="fileUploaddocument" runat="server" />
<asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
<asp:HiddenField ID="hdn_imgpath" runat="server" />
<asp:HiddenField ID="hdnAssignedToID" runat="server" />
<asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
