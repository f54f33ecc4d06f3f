/* Start page (WFInicioform.aspx). Its buttons' scripts are written by the server inline. */
