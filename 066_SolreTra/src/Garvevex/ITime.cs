/*
 * Supplies the current time through an interface so it can be substituted.
 */
using System;

namespace SolreTra.Garvevex
{
    public interface ITime
    {
        DateTime Now { get; }
    }
}
