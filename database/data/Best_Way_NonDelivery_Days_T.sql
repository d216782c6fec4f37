-- Holidays with no deliveries.
INSERT INTO Best_Way_NonDelivery_Days_T VALUES (1, 1, 'New Year''s Day'), (5, 25, 'Memorial Day'), (7, 4, 'Independence Day'), (12, 25, 'Christmas Day');
