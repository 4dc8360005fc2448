/*
 * Entity Framework context exposing one set per table of the model. Bands and Modes create it with
 * a connection string from GetConnectionString and read whole tables.
 */
using System;
using System.Data.Entity;

namespace LOGicModel
{
    public class LOGicEntities : DbContext
    {
        /// <summary>
        /// Uses the connection named LOGicEntities from configuration.
        /// </summary>
        public LOGicEntities()
            : base("name=LOGicEntities")
        {
        }

        public LOGicEntities(String initializerParm)
            : base(initializerParm)
        {
        }

        /// <summary>
        /// Adds no model configuration.
        /// </summary>
        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {            
        }

        public virtual DbSet<Bandmstr> Bandmstrs { get; set; }
        public virtual DbSet<Mode> Modes { get; set; }
        public virtual DbSet<Pfxndx> Pfxndxes { get; set; }
        public virtual DbSet<Prefix> Prefixes { get; set; }


        public virtual DbSet<Membership> Memberships { get; set; }

        public virtual DbSet<Qslman> Qslmen { get; set; }
        
        public virtual DbSet<List> Lists { get; set; }
        public virtual DbSet<Logfield> Logfields { get; set; }
        public virtual DbSet<Radiomem> Radiomems { get; set; }
    }
}
