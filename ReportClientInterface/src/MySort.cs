/*
 * Supplies an IComparer whose Compare reports every x as less than y, whatever the arguments.
 */
using System.Collections.Generic;
using System.Collections;
namespace ReportClientInterface
{
    public class MySort : IComparer
    {
        public MySort()
        {

        }
        #region IComparer 成员

        public int Compare(object x, object y)
        {
            return -1;
            
        }

        #endregion
    }
}
