using System.Collections.Generic; 
namespace WelroNex.MireVia.Ui
{
	/// <summary>
	/// DataBag Generic Class that simply holds object references. Useful primarily when passing parameters to
	/// routines where the parameters are not known in advance. An member might add stuff to the DataBag, and a consuming
	/// routine grabs it.
	/// </summary>
	public class DataBag<T>
	{
		/// <summary>
		/// Store an item and return an Index for later retrieval
		/// </summary>
		/// <param name="data">Item to store</param>
		/// <returns>Index of the stored item</returns>
		public int Store(T data)
		{
           
            // Pre-incremented, so with the start value of 1 the first Store returns 2, then 3, and
            // so on. Clear does not reset the numbering.
            iNextID++;
            _dicContainer.Add(iNextID, data);
			return iNextID;
		}
		/// <summary>
		/// Retrieve using Index obtained from Store
		/// </summary>
		/// <param name="iIndex">Index obtained from Store</param>
		/// <returns>The stored item, or the default value if not found</returns>
		public T Retrieve(int iIndex)
		{
            // An unknown or removed index yields default(T), null for reference types, instead of
            // throwing.
            if (_dicContainer.ContainsKey(iIndex)) return _dicContainer[iIndex];

            return default(T);
		}
		
		/// <summary>
		/// Remove item by index
		/// </summary>
		/// <param name="iIndex">Index obtained from Store</param>
		public void Remove(int iIndex)
		{
            // Removing an index that is not stored does nothing.
            _dicContainer.Remove(iIndex);
		}


		/// <summary>
		/// Clear the DataBag.
		/// </summary>
		public void Clear()
		{
            _dicContainer.Clear();
		}
		private Dictionary<int, T> _dicContainer = new Dictionary<int, T>();
        private int iNextID = 1;



	}

}
