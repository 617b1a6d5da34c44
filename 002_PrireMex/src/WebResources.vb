' The client scripts that Button and Dialog register through GetWebResourceUrl.
<Assembly: System.Web.UI.WebResource("PrireMex.Button.js", "text/javascript")> 
<Assembly: System.Web.UI.WebResource("PrireMex.Dialog.js", "text/javascript")> 
