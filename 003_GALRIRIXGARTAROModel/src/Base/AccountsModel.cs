/*
 * Holds an account's name and balance and its incoming and outgoing transactions. Balance is set
 * directly and is not derived from the two lists, and both lists stay null until a caller assigns
 * them.
 */
using System;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.Model.Base
{
    public class AccountsModel
    {
        private string _accountName;
        private decimal _balance;
        private List<Transaction> _income;
        private List<Transaction> _outcome;

        public String AccountName
        {
            get { return _accountName; }
            set { _accountName = value; }
        }

        public decimal Balance
        {
            get { return _balance; }
            set { _balance = value; }
        }

        public List<Transaction> Income
        {
            get { return _income; }
            set { _income = value; }
        }

        public List<Transaction> Outcome
        {
            get { return _outcome; }
            set { _outcome = value; }
        }
    }

    /// <summary>
    /// One movement of money, made up of a decimal amount and a free-text category.
    /// </summary>
    public class Transaction
    {
        private decimal _amount;
        private string _category;

        public decimal Amount
        {
            get { return _amount; }
            set { _amount = value; }
        }

        public string Category
        {
            get { return _category; }
            set { _category = value; }
        }
    }
}
