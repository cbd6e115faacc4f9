/*
 * Read-only invoice contracts: the invoice with branch, seller, client, date, total and article
 * lines, plus small interfaces for a branch, a seller and one article line.
 */
using System;
using System.Collections.Generic;

namespace Brilania.PromocionesCommons.Interfaces
{
    public interface IInvoiceBranch
    {
        string BranchID { get; }
    }

    public interface IInvoiceSeller
    {
        string EmployeeID { get; }
    }

    public interface IInvoiceArticle
    {
        string InvoiceArticleID { get; }
        string ArticleCode { get; }
        decimal ItemUnitPrice { get; }
        bool IsReturnItem { get; }
    }

    public interface IInvoice
    {
        /// <summary>
        /// Número de la factura
        /// </summary>
        string InvoiceNumber { get; }
        string BranchID { get; }
        string SellerID { get; }
        string Client { get; }
        /// <summary>
        /// Articles is typed as a mutable List, so any holder of the invoice can add or remove
        /// lines through it.
        /// </summary>
        List<IInvoiceArticle> Articles { get; }
        DateTime Date { get; }
        decimal Total { get; }
    }
}
