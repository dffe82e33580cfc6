using System;

/// <summary>
/// Immutable record. The constructor parameters map to fields with different names: directionId
/// becomes customerId, meterId becomes productId, dt and tt become openedAt and closedAt, countname
/// becomes note, count becomes quantity, and value becomes total.
/// </summary>
public sealed class OrderRecord
{
    private int orderId;
    private int customerId;
    private int productId;
    private DateTime openedAt;
    private DateTime closedAt;
    private string note;
    private int quantity;
    private decimal total;

    //constructor
    public OrderRecord(int id, int directionId, int meterId, DateTime dt, DateTime tt, string countname,
                        int count, decimal value)
    {
        orderId = id;
        customerId = directionId;
        productId = meterId;
        openedAt = dt;
        closedAt = tt;
        note = countname;
        quantity = count;
        total = value;

    }
    public int GetOrderId()
    {
        return orderId;
    }

    public int GetCustomerId()
    {
        return customerId;
    }

    public int GetProductId()
    {
        return productId;
    }

    public DateTime GetOpenedAt()
    {
        return openedAt;
    }

    public DateTime GetClosedAt()
    {
        return closedAt;
    }

    public string GetNote()
    {
        return note;
    }

    public int GetQuantity()
    {
        return quantity;
    }

    public decimal GetTotal()
    {
        return total;
    }
}
