namespace SyncLockStatus
{
    /// <summary>
    /// The client's product id, passed as an SPIBase.ProductIds (SPIBase and SPIComConfig). Its
    /// value is outside SPIBase.ProductIds, so it names no other product (its category is General).
    /// </summary>
    public enum ProductIds
    {
        SUSO = 100,
    }
}
