<%@ WebHandler Class="disform" %>
