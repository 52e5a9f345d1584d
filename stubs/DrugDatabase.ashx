<%@ WebHandler Language="C#" Class="Stubs.DrugDatabaseService" %>
