namespace Framework.SystemEx
{
    /// <summary>
    /// An item with its position in a list.
    /// </summary>
    public class IndexedItem<TIndex, TItem>
    {
        public TIndex index;
        public TItem item;

        public IndexedItem(TIndex index, TItem item)
        {
            this.index = index;
            this.item = item;
        }
    }
}
