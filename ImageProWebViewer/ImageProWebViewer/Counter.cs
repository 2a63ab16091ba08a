namespace ImageProWebViewer
{
    /// <summary>
    /// Einfacher fortlaufender Zähler
    /// </summary>
    public class Counter
    {

        private int iNumber = 0;


        /// <summary>
        /// Erzeugt einen neuen Counter (Startet mit 0)
        /// </summary>
        public Counter()
        {
            iNumber = 0;
        }

        /// <summary>
        /// Konstruktor mit Start-Nummer
        /// </summary>
        /// <param name="FirstNumber">Startnummer</param>
        public Counter(int FirstNumber)
        {
            iNumber = FirstNumber;
        }

        /// <summary>
        /// Liefert die nächste Nummer
        /// </summary>
        /// <returns>Die nächste Nummer</returns>
        public int NextNumber
        {
            // Returns the current value, then advances. new Counter(5) yields 5, 6, 7. Every read
            // of this property advances it.
            get
            {
                int n = iNumber;
                iNumber++;
                return n;
            }
        }


    }

}
