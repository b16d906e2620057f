/*
 * Represents a continuation with an id, a name, one master created in the constructor, and a list
 * of slaves. CreateContinuationSlave passes this continuation to a new slave and calculates its
 * key, but the slave joins the list only when passed to AddContinuationSlave. That method rejects
 * slaves whose Parent is another continuation and recalculates the key once if it matches a key
 * already listed.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.Common.Drawing;

namespace JALBERIO.FX.Common.Drawing
{
   [Serializable]
   public class Continuation : IContinuation
   {
      //############# CONSTANT FIELDS ##############################
      public const String K_CONTINUATION_MASTER_KEY_SUFFIX = @"\M";
      public const String K_CONTINUATION_SLAVE_KEY_SUFFIX = @"\S";

      //############# PRIVATE FIELDS ###############################
      private String m_Name;
      private String m_Id;
      private ContinuationMaster m_Master;
      private List<IContinuationSlave> m_SlaveList;

      //############# PUBLIC METHODS ###############################
      public Continuation(String id, String name)
      {
         this.m_Id = id;
         this.m_Name = name;

         m_Master = new ContinuationMaster();
         m_Master.SetParent(this);

         m_SlaveList = new List<IContinuationSlave>();
      }

      //############# IContinuation INTERFACE IMPLEMENTATION #########

      #region IContinuation Members

      public String Id
      {
         get
         {
            return m_Id;
         }
         set
         {
            m_Id = value;
         }
      }

      public IContinuationMaster Master
      {
         get
         {
            return m_Master;
         }
      }

      public String Name
      {
         get
         {
            return m_Name;
         }
         set
         {
            m_Name = value;
         }
      }

      public JALBERIO.Utilities.Collections.Generics.IReadOnlyList< IContinuationSlave > Slaves
      {
         get
         {
            // Each read creates a new ReadOnlyList around m_SlaveList.
            return new ReadOnlyList<IContinuationSlave>(m_SlaveList);
         }
      }

      public void RemoveContinuationSlave(IContinuationSlave slave)
      {
         // List.Remove drops only the first equal entry and does nothing if the slave is absent.
         m_SlaveList.Remove(slave);
      }

      public IContinuationSlave CreateContinuationSlave()
      {
         IContinuationSlave slave = new ContinuationSlave(this);

         // The key is calculated here, but the slave is not yet added to the list.
         slave.CalculateKey();

         return slave;
      }

      public void AddContinuationSlave(IContinuationSlave slave)
      {
         if ( slave.Parent != this )
         {
            throw new Exception("Continuation.AddContinuationSlave() - Cannot add a Slave that belong to a different continuation");
         }

         //see if the slave key already exists
         bool found = false;
         foreach ( IContinuationSlave itSlave in m_SlaveList )
         {
            if ( itSlave.Key == slave.Key )
            {
               found = true;
               break;
            }
         }

         if ( found )
         {
            // A matching key is recalculated once before the slave is added, and the new key is
            // not compared again.
            slave.CalculateKey();
         }

         m_SlaveList.Add(slave);
      }
      #endregion    
   }
}
