/*
 * Gives an ICategory that keeps only the name passed at construction and answers the other members
 * with placeholder values.
 */
namespace JALBERIO.Catalogue.Dummy
{
    class Category : ICategory
    {
        private string name;

        public Category(string name)
        {
            this.name = name;
        }

        #region ICategory Members

        public IApplicationIDs Applications
        {
            // Each read builds a new ApplicationIDs, so separate calls never share one instance.
            get { return new ApplicationIDs(); }
        }

        public ICategories SubCategories
        {
            get { return null; }
        }

        public string Name
        {
            get { return this.name; }
        }

        public IColor GetColor(EUsage usage)
        {
            return null;
        }

        #endregion
    }
}
