<%@ WebService Language="C#" Class="Talbenor.WML.FindIT.ConstraintServiceDefinition.ConstraintService, Talbenor.WML.FindIT" %>
