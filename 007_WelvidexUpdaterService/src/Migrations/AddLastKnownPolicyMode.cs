using System;
using Microsoft.EntityFrameworkCore;

namespace Welvidex.Updater.Service.Migrations
{
    /// <summary>
    /// The Migration attribute's identifier is what EF Core stores in its migrations history table
    /// once Up succeeds. EF Core also sorts migrations by this identifier to decide the order in
    /// which they run, so it must stay unchanged once the migration has been applied anywhere.
    /// </summary>
    [global::Microsoft.EntityFrameworkCore.Infrastructure.DbContext(typeof(global::Welvidex.Updater.Service.Data.ProductStorageDbContext))]
    [global::Microsoft.EntityFrameworkCore.Migrations.Migration("20260528174050_AddLastKnownPolicyMode")]
    public class AddLastKnownPolicyMode : global::Microsoft.EntityFrameworkCore.Migrations.Migration
    {
        /// <inheritdoc />
        protected override void Up(global::Microsoft.EntityFrameworkCore.Migrations.MigrationBuilder migrationBuilder)
        {
            // Adds the column as NOT NULL with a default of 0. Without a default, adding a
            // required column would leave no value for rows already in product_registrations. With
            // it, every existing registration reads back as 0 until the application writes a mode.
            migrationBuilder.AddColumn<int>(
                name: "last_known_policy_mode",
                table: "product_registrations",
                type: "INTEGER",
                nullable: false,
                defaultValue: 0);
        }

        /// <inheritdoc />
        protected override void Down(global::Microsoft.EntityFrameworkCore.Migrations.MigrationBuilder migrationBuilder)
        {
            // Rolling back removes the column along with every stored mode value. Re-applying Up
            // afterwards brings the column back with 0 in each row, not the old values.
            migrationBuilder.DropColumn(
                name: "last_known_policy_mode",
                table: "product_registrations");
        }

        /// <inheritdoc />
        protected override void BuildTargetModel(global::Microsoft.EntityFrameworkCore.ModelBuilder modelBuilder)
        {
#pragma warning disable 612, 618
            // Records which EF Core version the model below was built with. EF Core reads this
            // model to compare against the current model when working out the next migration's
            // operations.
            modelBuilder
                .HasAnnotation("ProductVersion", "10.0.0");

            // Entities here are named by string rather than by CLR type. This lets the stored
            // model stay valid even if the ProductRegistration class is later renamed or changed.
            modelBuilder.Entity("Welvidex.Updater.Service.Data.ProductRegistration", b =>
                {
                    // ValueGeneratedOnAdd leaves the key to the database on insert, so new
                    // entities are saved without setting Id themselves.
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    // DateTimeOffset values are stored as TEXT, so ordering and comparison in the
                    // database follow the stored text form.
                    b.Property<DateTimeOffset>("AddedAtUtc")
                        .HasColumnType("TEXT")
                        .HasColumnName("added_at_utc");

                    // Required with no HasMaxLength, so the display name is non-null but has no
                    // length limit in this model.
                    b.Property<string>("CustomDisplayName")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("custom_display_name");

                    b.Property<string>("CustomVersion")
                        .IsRequired()
                        .HasMaxLength(2000)
                        .HasColumnType("TEXT")
                        .HasColumnName("custom_version");

                    // Unlike its neighbouring discovery columns, this one has no IsRequired, so it
                    // may be null.
                    b.Property<string>("DiscoveryAccessibility")
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName("discovery_accessibility");

                    b.Property<string>("DiscoveryMethod")
                        .IsRequired()
                        .HasMaxLength(100)
                        .HasColumnType("TEXT")
                        .HasColumnName("discovery_method");

                    b.Property<string>("DiscoverySource")
                        .IsRequired()
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName("discovery_source");

                    b.Property<long>("ImportId")
                        .HasColumnType("INTEGER")
                        .HasColumnName("import_id");

                    b.Property<string>("InstallLocation")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("install_location");

                    // Nullable, so a registration can exist without any activity time recorded.
                    b.Property<DateTimeOffset?>("LastActivityAtUtc")
                        .HasColumnType("TEXT")
                        .HasColumnName("last_activity_at_utc");

                    // This entry matches the column added in Up in name, CLR type and INTEGER
                    // storage. That match lets the next model comparison see no difference for it.
                    b.Property<int>("LastKnownPolicyMode")
                        .HasColumnType("INTEGER")
                        .HasColumnName("last_known_policy_mode");

                    b.Property<string>("LastKnownState")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("last_known_state");

                    b.Property<DateTimeOffset>("LastSeenAtUtc")
                        .HasColumnType("TEXT")
                        .HasColumnName("last_seen_at_utc");

                    b.HasKey("Id");

                    // At most one registration may exist for each pair of install location and
                    // display name. Inserting a second row with the same pair fails at the
                    // database.
                    b.HasIndex("InstallLocation", "CustomDisplayName")
                        .IsUnique()
                        .HasDatabaseName("ix_product_registrations_install_location_custom_display_name");

                    // A null schema maps the entity into the database's default schema under the
                    // table name given.
                    b.ToTable("product_registrations", (string)null);
                });

            // Describes product_sources, which the Up and Down of this migration leave untouched.
            // It is listed so that the stored model is complete.
            modelBuilder.Entity("Welvidex.Updater.Service.Data.ProductSource", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    // Limited to 64 characters and required, so a source row cannot be stored
                    // without a hash.
                    b.Property<string>("ContentHash")
                        .IsRequired()
                        .HasMaxLength(64)
                        .HasColumnType("TEXT")
                        .HasColumnName("content_hash");

                    b.Property<string>("DownloadUrl")
                        .IsRequired()
                        .HasMaxLength(1000)
                        .HasColumnType("TEXT")
                        .HasColumnName("download_url");

                    b.Property<string>("FileName")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("file_name");

                    // A bool has no separate column type here and is stored as INTEGER.
                    b.Property<bool>("IsVerified")
                        .HasColumnType("INTEGER")
                        .HasColumnName("is_verified");

                    b.Property<DateTimeOffset?>("LastCheckedAtUtc")
                        .HasColumnType("TEXT")
                        .HasColumnName("last_checked_at_utc");

                    b.Property<DateTimeOffset?>("LastDownloadedAtUtc")
                        .HasColumnType("TEXT")
                        .HasColumnName("last_downloaded_at_utc");

                    b.Property<string>("ProductKey")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("product_key");

                    b.Property<DateTimeOffset>("RegisteredAtUtc")
                        .HasColumnType("TEXT")
                        .HasColumnName("registered_at_utc");

                    // Stored as a plain INTEGER, so any mapping from values to kinds lives in
                    // application code, not the database.
                    b.Property<int>("SourceKind")
                        .HasColumnType("INTEGER")
                        .HasColumnName("source_kind");

                    b.Property<string>("Version")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("version");

                    b.HasKey("Id");

                    // Each product key may have each version only once. Registering the same key
                    // and version twice is rejected by this unique index.
                    b.HasIndex("ProductKey", "Version")
                        .IsUnique()
                        .HasDatabaseName("ix_product_sources_product_key_version");

                    b.ToTable("product_sources", (string)null);
                });

            // Describes product_state_events, which have their own integer key and no relationship
            // declared to registrations in this model.
            modelBuilder.Entity("Welvidex.Updater.Service.Data.ProductStateEvent", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    b.Property<DateTimeOffset>("CreatedAtUtc")
                        .HasColumnType("TEXT")
                        .HasColumnName("created_at_utc");

                    b.Property<string>("EventType")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("event_type");

                    // Nullable, so an event row can exist with no handled time set.
                    b.Property<DateTimeOffset?>("HandledAtUtc")
                        .HasColumnType("TEXT")
                        .HasColumnName("handled_at_utc");

                    b.Property<string>("ProductKey")
                        .IsRequired()
                        .HasMaxLength(255)
                        .HasColumnType("TEXT")
                        .HasColumnName("product_key");

                    b.Property<int>("Severity")
                        .HasColumnType("INTEGER")
                        .HasColumnName("severity");

                    b.Property<string>("State")
                        .IsRequired()
                        .HasColumnType("TEXT")
                        .HasColumnName("state");

                    b.HasKey("Id");

                    // Neither index on this table is unique, so duplicate events for the same key,
                    // type and state can all be stored. This one supports lookups filtered by
                    // product key alone.
                    b.HasIndex("ProductKey")
                        .HasDatabaseName("ix_product_state_events_product_key");

                    // Supports lookups that filter by product key, event type and state together,
                    // in that column order.
                    b.HasIndex("ProductKey", "EventType", "State")
                        .HasDatabaseName("ix_product_state_events_product_key_event_type_state");

                    b.ToTable("product_state_events", (string)null);
                });

            // Describes update_statistics, where each counter is a non-nullable INTEGER. A row
            // therefore always carries a value for every count.
            modelBuilder.Entity("Welvidex.Updater.Service.Data.UpdateStatistics", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasColumnType("INTEGER")
                        .HasColumnName("id");

                    b.Property<int>("CheckCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("check_count");

                    b.Property<int>("DownloadCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("download_count");

                    b.Property<int>("FailureCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("failure_count");

                    b.Property<int>("InstallCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("install_count");

                    b.Property<int>("PendingCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("pending_count");

                    // Nullable, so a statistics row need not point at any registration. No
                    // relationship is declared in this model, so the database does not check that
                    // the value names an existing registration.
                    b.Property<long?>("ProductRegistrationId")
                        .HasColumnType("INTEGER")
                        .HasColumnName("product_registration_id");

                    b.Property<int>("RetryCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("retry_count");

                    b.Property<int>("SkipCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("skip_count");

                    b.Property<int>("SuccessCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("success_count");

                    b.Property<int>("UninstallCount")
                        .HasColumnType("INTEGER")
                        .HasColumnName("uninstall_count");

                    b.HasKey("Id");

                    // Maps the statistics entity to update_statistics in the default schema. This
                    // is the last table in the model recorded for this migration.
                    b.ToTable("update_statistics", (string)null);
                });
#pragma warning restore 612, 618
        }
    }
}
