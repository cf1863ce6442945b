/*
 * Numbers a finished list of pages from 1 and passes the total to each page: four pages become 1
 * of 4 through 4 of 4.
 */
using Spire.Doc;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Talbenor.WML.FindIT.Templating
{
    public static class PageListExtensions
    {
        public static void SetPageNumbers(this List<PageBase> pages)
        {
            for (int i = 0; i < pages.Count; i++)
            {
                PageBase page = pages[i];
                page.SetPageNumber((i + 1), pages.Count);
            }
        }
    }
}
